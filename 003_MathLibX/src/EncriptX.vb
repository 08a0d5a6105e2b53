''' <summary>
''' Scrambles or restores a string with a password: the sum of the password's character codes seeds
''' the VB random generator, and each character code is shifted up when encoding or down when
''' decoding by a pseudo-random step from 0 to 200, wrapping by 255. Encoding puts the password in
''' front of the data. Decoding first decodes that prefix and returns False, leaving stringdata
''' unchanged, unless it matches. A runtime error also returns False.
''' </summary>
Public Class EncriptX

    Private Sub UserControl1_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

    End Sub
    Public Function encrypt(ByVal Password As String, ByRef stringdata As String, ByVal forward As Boolean) As Boolean
        Const maxoffset As Integer = 255
        Const maxfactor As Integer = 200
        Dim factor, i, maxi, mini As Long
        Dim smarker As String
        Dim ps As String
        Dim outstring As String
        Dim passwordSeed, stringrown, offset, newoffset As Long
        Dim speed As Single
        On Error GoTo 100
        encrypt = False
        outstring = ""
        For i = 1 To Len(Password)
            smarker = ""
            smarker = Mid$(Password, i, 1)
            passwordSeed = passwordSeed + Asc(smarker)
        Next
        ' Reseeding with the negated sum and then calling Randomize makes the factor sequence
        ' repeat for the same password, which decoding depends on.
        speed = Rnd(-passwordSeed)
        Randomize(passwordSeed)
        If forward Then
            ps = Password & stringdata
        Else
            ps = stringdata
        End If
        If Not forward Then
            outstring = ""
            ' This loop draws the first Len(Password) factors, as the encoding loop did for the
            ' prefix, so the main loop below continues the stream at the right place.
            For i = 1 To Len(Password)
                factor = CLng(Rnd() * maxfactor)
                smarker = Mid$(ps, i, 1)
                newoffset = Asc(smarker)
                newoffset = newoffset - factor
                If newoffset < 0 Then newoffset += maxoffset
                If newoffset > maxoffset Then newoffset -= maxoffset
                If factor > 0 And Asc(smarker) = 0 Then newoffset = maxoffset
                smarker = Chr(newoffset)
                outstring = outstring & smarker
            Next
            ' Text comparison ignores case.
            If StrComp(Password, outstring, CompareMethod.Text) <> 0 Then Exit Function
        End If
        outstring = ""
        If forward Then
            mini = 1
        Else
            mini = Len(Password) + 1
        End If
        For i = mini To Len(ps)
            factor = CLng(Rnd() * maxfactor)
            smarker = Mid$(ps, i, 1)
            newoffset = Asc(smarker)
            If forward Then
                newoffset += factor
            Else
                newoffset -= factor
            End If
            ' Example: code 100 with factor 180 encodes to 280-255=25, and decoding gives
            ' 25-180=-155, plus 255, which is 100 again.
            If newoffset < 0 Then newoffset += maxoffset
            If newoffset > maxoffset Then newoffset -= maxoffset
            ' Wrapping by 255 would give code 255 the result of code 0, so 255 is written as 0,
            ' which no other code gives while factor is above 0.
            If factor > 0 And forward And Asc(smarker) = maxoffset Then newoffset = 0
            If factor > 0 And Not forward And Asc(smarker) = 0 Then newoffset = maxoffset
            smarker = Chr(newoffset)
            outstring = outstring & smarker
        Next
        stringdata = outstring
        encrypt = True
100:
    End Function

End Class
