''' <summary>
''' Turns text into byte arrays in four ways: space-separated hex tokens, space-separated decimal
''' tokens, a mixed form where plain characters become their character codes and bracketed groups
''' hold d-decimal, h-hex or control-code names, and a plain character-by-character copy. Each
''' function fills a scratch buffer one slot longer than the input and counts the bytes written in
''' rb. It then copies the first rb bytes into an exactly sized result, so input that yields no
''' bytes returns an empty array. The functions share no state and can be called in any order.
''' </summary>
Module BytesConverter
    Public Function MessageHexToBytes(ByVal InputString As String) As Byte()
        ' Splitting a string of length L on spaces gives at most L+1 tokens, and this array holds
        ' L+1 bytes, so every accepted token has a slot.
        Dim RetBytes(InputString.Length) As Byte
        Dim rb As Integer = 0

        Dim SrcBytesString() As String = InputString.Split(" ")
        Dim LenS As Integer = SrcBytesString.Length - 1
        Dim SrcBytes(LenS) As String
        Array.Clear(SrcBytes, 0, LenS)
        Dim iss As Integer = 0
        ' Trim strips other whitespace such as tabs; doubled spaces still leave empty tokens,
        ' which fail parsing below and are dropped.
        For Each [sByte] In SrcBytesString
            SrcBytes(iss) = [sByte].Trim
            iss += 1
        Next

        For i As Integer = 0 To SrcBytes.Length - 1
            ' Any token that is not hex or exceeds FF is skipped by the empty Catch, so "0A ff zz
            ' 100" yields {10, 255}: zz is not hex and 100 hex is 256.
            Try
                Dim TestByteString As String = SrcBytes(i)
                Dim TestByte As Byte = Byte.Parse(TestByteString, System.Globalization.NumberStyles.HexNumber)
                RetBytes(rb) = TestByte
                rb += 1
            Catch
            End Try
        Next
        ' With rb = 0 this declares an upper bound of -1, which is an empty array rather than an
        ' error.
        Dim RealBytes(rb - 1) As Byte
        Array.Copy(RetBytes, RealBytes, rb)

        MessageHexToBytes = RealBytes
    End Function

    Public Function MessageDecToBytes(ByVal InputString As String) As Byte()
        Dim RetBytes(InputString.Length) As Byte
        Dim rb As Integer = 0

        Dim SrcBytesString() As String = InputString.Split(" ")
        Dim LenS As Integer = SrcBytesString.Length - 1
        Dim SrcBytes(LenS) As String
        Array.Clear(SrcBytes, 0, LenS)
        Dim iss As Integer = 0
        For Each [sByte] In SrcBytesString
            SrcBytes(iss) = [sByte].Trim
            iss += 1
        Next

        For i As Integer = 0 To SrcBytes.Length - 1
            ' CInt rejects non-numeric text and Convert.ToByte rejects values outside 0 to 255;
            ' both failures are swallowed, so "65 300 -1 x 7" yields {65, 7}.
            Try
                Dim TestByteString As Integer = CInt(SrcBytes(i))
                Dim TestByte As Byte = Convert.ToByte(TestByteString)
                RetBytes(rb) = TestByte
                rb += 1
            Catch
            End Try
        Next
        Dim RealBytes(rb - 1) As Byte
        Array.Copy(RetBytes, RealBytes, rb)

        MessageDecToBytes = RealBytes
    End Function
    ''' <summary>
    ''' Plain characters map to their codes, and text between [ and ] is buffered and decoded at ]
    ''' as space-separated tokens, so "A[d66 h43 CR]" gives 65, 66, 67, 13. Unlike the two parsers
    ''' above, a bad d or h token here is not caught and throws to the caller.
    ''' </summary>
    Public Function MessageToBytes(ByVal InputString As String) As Byte()
        Dim RetBytes(InputString.Length) As Byte
        Dim iss As Integer = 0
        Dim TestChar As Char
        Dim rb As Integer = 0
        ' True outside brackets, so characters are emitted directly; False after [, so characters
        ' collect in BufferSpecChars until ].
        Dim FirstTimeNextChar As Boolean = True
        Dim BufferSpecChars As String = ""

        ' The Int16 counter limits input to 32768 characters; a longer string makes the loop bound
        ' conversion throw an OverflowException.
        For i As Int16 = 0 To InputString.Length - 1
            TestChar = InputString.Substring(i, 1)
            ' A ] outside brackets decodes an empty buffer, which yields one empty token that
            ' matches no branch, so it adds nothing; neither bracket is ever emitted as a byte.
            If TestChar = "]" Then
                Dim SrcBytesString() As String = BufferSpecChars.Split(" ")
                Dim LenS As Integer = SrcBytesString.Length - 1
                Dim SrcBytes(LenS) As String
                Array.Clear(SrcBytes, 0, LenS)
                Dim iss2 As Integer = 0
                For Each [sByte] In SrcBytesString
                    SrcBytes(iss2) = [sByte].Trim
                    iss2 += 1
                Next

                For l As Integer = 0 To SrcBytes.Length - 1
                    ' The "d" test only matches a leading "d", so a hex token such as "h0d" reaches
                    ' the "h" test. The control names are upper case, so they never match either
                    ' test.
                    If SrcBytes(l).StartsWith("d", StringComparison.Ordinal) Then
                        ' Substring(1) drops the d; CInt failures and values over 255 propagate as
                        ' exceptions.
                        Dim TestByteString As Integer = CInt(SrcBytes(l).Substring(1))
                        Dim TestByte As Byte = Convert.ToByte(TestByteString)
                        RetBytes(rb) = TestByte
                        rb += 1
                    ElseIf SrcBytes(l).Contains("h") Then
                        ' Contains accepts an h anywhere, but the first character is dropped
                        ' regardless, so only a leading h leaves parsable hex, as in h1B giving
                        ' 27.
                        Dim TestByteString As String = SrcBytes(l).Substring(1)
                        Dim TestByte As Byte = Byte.Parse(TestByteString, System.Globalization.NumberStyles.HexNumber)
                        RetBytes(rb) = TestByte
                        rb += 1
                    ElseIf SrcBytes(l) = "NUL" Then
                        RetBytes(rb) = 0
                        rb += 1
                    ElseIf SrcBytes(l) = "SOH" Then
                        RetBytes(rb) = 1
                        rb += 1
                    ElseIf SrcBytes(l) = "STX" Then
                        RetBytes(rb) = 2
                        rb += 1
                    ElseIf SrcBytes(l) = "ETX" Then
                        RetBytes(rb) = 3
                        rb += 1
                    ElseIf SrcBytes(l) = "EOT" Then
                        RetBytes(rb) = 4
                        rb += 1
                    ElseIf SrcBytes(l) = "ENQ" Then
                        RetBytes(rb) = 5
                        rb += 1
                    ElseIf SrcBytes(l) = "ACK" Then
                        RetBytes(rb) = 6
                        rb += 1
                    ElseIf SrcBytes(l) = "BEL" Then
                        RetBytes(rb) = 7
                        rb += 1
                    ElseIf SrcBytes(l) = "BS" Then
                        RetBytes(rb) = 8
                        rb += 1
                    ElseIf SrcBytes(l) = "HT" Then
                        RetBytes(rb) = 9
                        rb += 1
                    ElseIf SrcBytes(l) = "LF" Then
                        RetBytes(rb) = 10
                        rb += 1
                    ElseIf SrcBytes(l) = "VT" Then
                        RetBytes(rb) = 11
                        rb += 1
                    ElseIf SrcBytes(l) = "FF" Then
                        RetBytes(rb) = 12
                        rb += 1
                    ElseIf SrcBytes(l) = "CR" Then
                        RetBytes(rb) = 13
                        rb += 1
                    ElseIf SrcBytes(l) = "SO" Then
                        RetBytes(rb) = 14
                        rb += 1
                    ElseIf SrcBytes(l) = "SI" Then
                        RetBytes(rb) = 15
                        rb += 1
                    ElseIf SrcBytes(l) = "DLE" Then
                        RetBytes(rb) = 16
                        rb += 1
                    ElseIf SrcBytes(l) = "DC1" Then
                        RetBytes(rb) = 17
                        rb += 1
                    ElseIf SrcBytes(l) = "DC2" Then
                        RetBytes(rb) = 18
                        rb += 1
                    ElseIf SrcBytes(l) = "DC3" Then
                        RetBytes(rb) = 19
                        rb += 1
                    ElseIf SrcBytes(l) = "DC4" Then
                        RetBytes(rb) = 20
                        rb += 1
                    ElseIf SrcBytes(l) = "NAK" Then
                        RetBytes(rb) = 21
                        rb += 1
                    ElseIf SrcBytes(l) = "SYN" Then
                        RetBytes(rb) = 22
                        rb += 1
                    ElseIf SrcBytes(l) = "ETB" Then
                        RetBytes(rb) = 23
                        rb += 1
                    ElseIf SrcBytes(l) = "CAN" Then
                        RetBytes(rb) = 24
                        rb += 1
                    ElseIf SrcBytes(l) = "EM" Then
                        RetBytes(rb) = 25
                        rb += 1
                    ElseIf SrcBytes(l) = "SUB" Then
                        RetBytes(rb) = 26
                        rb += 1
                    ElseIf SrcBytes(l) = "ESC" Then
                        RetBytes(rb) = 27
                        rb += 1
                    ElseIf SrcBytes(l) = "FS" Then
                        RetBytes(rb) = 28
                        rb += 1
                    ElseIf SrcBytes(l) = "GS" Then
                        RetBytes(rb) = 29
                        rb += 1
                    ElseIf SrcBytes(l) = "RS" Then
                        RetBytes(rb) = 30
                        rb += 1
                    ElseIf SrcBytes(l) = "US" Then
                        RetBytes(rb) = 31
                        rb += 1
                    End If
                Next
                ' Clearing the buffer and returning to direct mode lets each later group decode on
                ' its own.
                BufferSpecChars = ""
                FirstTimeNextChar = True
            ElseIf TestChar = "[" Then
                ' A second [ before ] just keeps buffering, so brackets do not nest; text after an
                ' unclosed [ is discarded when the loop ends.
                FirstTimeNextChar = False
            Else
                If FirstTimeNextChar Then
                    ' Convert.ToByte on a Char throws an OverflowException for codes above 255,
                    ' which aborts the whole conversion.
                    RetBytes(rb) = Convert.ToByte(TestChar)
                    rb += 1
                Else
                    BufferSpecChars &= TestChar
                End If
            End If
        Next
        Dim RealBytes(rb - 1) As Byte
        Array.Copy(RetBytes, RealBytes, rb)

        MessageToBytes = RealBytes
    End Function

    ''' <summary>
    ''' Copies each character's code into one byte, so "AB" gives {65, 66}; a character code above
    ''' 255 throws an OverflowException.
    ''' </summary>
    Public Function StringToBytes(ByVal InputString As String) As Byte()
        Dim RetBytes(InputString.Length) As Byte
        Dim iss As Integer = 0
        Dim TestChar As Char
        Dim rb As Integer = 0
        Dim FirstTimeNextChar As Boolean = True
        Dim BufferSpecChars As String = ""

        For i As Int16 = 0 To InputString.Length - 1
            TestChar = InputString.Substring(i, 1)
            If FirstTimeNextChar Then
                RetBytes(rb) = Convert.ToByte(TestChar)
                rb += 1
            Else
                BufferSpecChars &= TestChar
            End If
        Next
        Dim RealBytes(rb - 1) As Byte
        Array.Copy(RetBytes, RealBytes, rb)

        StringToBytes = RealBytes
    End Function
End Module
