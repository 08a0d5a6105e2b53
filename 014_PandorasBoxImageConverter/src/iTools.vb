''' <summary>
''' Contract with one member that hands back a token as a string.
''' </summary>
Public Interface iTools
	Function GetToken() As String
End Interface
