' Stand-in for the user32 calls FindWindow and SetForegroundWindow (declared in a SendKeysToWindow
' class that is not among the files), which can't be had outside Windows. It does the same for this
' program's own windows: find an open form by its title and bring it to the front.
Public Class SendKeysToWindow

    ''' <summary>
    ''' Handle of the open form whose title is windowName (and whose class name, when given, is
    ''' className), or IntPtr.Zero when there is none.
    ''' </summary>
    Public Shared Function FindWindow(ByVal className As String, ByVal windowName As String) As IntPtr
        For Each f As Form In Application.OpenForms
            If (windowName Is Nothing OrElse f.Text = windowName) AndAlso (className Is Nothing OrElse f.GetType().Name = className) Then
                Return f.Handle
            End If
        Next
        Return IntPtr.Zero
    End Function

    Public Shared Function SetForegroundWindow(ByVal hWnd As IntPtr) As Boolean
        Dim f As Form = TryCast(Control.FromHandle(hWnd), Form)
        If f Is Nothing Then Return False
        f.Activate()
        Return True
    End Function

End Class
