' Geometry and message helpers shared as free functions: degree/radian conversion, rotation of a
' 2D point about the origin, 2D and 3D Euclidean distances, two angle measures with different
' conventions, and a converter from a text message with bracketed tokens to a byte array. The
' functions are independent apart from RotatePointGetXYZ calling GetRadians, PointAngle calling
' GetDegree and AngleBetweenPoints using m_Rad2Deg. No state changes after start-up. Option Strict
' Off is needed because PointAngle reads members of a value typed as Object.
Option Strict Off
Option Explicit On

Imports System.Windows.Media.Media3D

Module Helper

    ''' <summary>
    ''' Multiplying radians by this factor (about 57.2958) gives degrees; AngleBetweenPoints relies
    ''' on it.
    ''' </summary>
    Dim m_Rad2Deg As Double = 180.0 / Math.PI
    Dim m_Deg2Rad As Double = Math.PI / 180.0

    ''' <summary>
    ''' Rotates p about the origin (0,0) by angle degrees, counterclockwise when Y points up. For
    ''' example, (1,0) rotated by 90 gives about (0,1), with X a tiny rounding residue rather than
    ''' exactly 0. The result is a Single-precision PointF.
    ''' </summary>
    Function RotatePointGetXYZ(p As System.Drawing.PointF, angle As Double) As System.Drawing.PointF


        ' Create the point to return
        Dim pointOut As System.Drawing.PointF
        Dim inX As Double = 0
        Dim inY As Double = 0
        Dim outX As Double = 0
        Dim outY As Double = 0
        Dim newX As Double = 0
        Dim newY As Double = 0

        ' angle is passed ByVal, so converting it in place leaves the caller's value unchanged.
        angle = GetRadians(angle)

        ' Get the translated point components
        inX = p.X
        inY = p.Y

        ' Rotate the point
        outX = Math.Cos(angle) * inX - Math.Sin(angle) * inY
        outY = Math.Sin(angle) * inX + Math.Cos(angle) * inY

        newX = (outX)
        newY = (outY)

        ' Set the return point components
        pointOut = New System.Drawing.PointF(newX, newY)

        ' Return the value
        Return pointOut

    End Function

    ''' <summary>
    ''' degrees is ByRef but only read, so the caller's variable is never modified.
    ''' </summary>
    Public Function GetRadians(ByRef degrees As Double) As Double

        Return (degrees * Math.PI) / 180

    End Function

    Public Function GetDegree(ByRef radians As Double) As Double

        Return (radians * 180) / Math.PI

    End Function

    ''' <summary>
    ''' Plain Euclidean distance; (0,0) to (3,4) gives 5.
    ''' </summary>
    Public Function Distance2D(x1 As Double, y1 As Double, x2 As Double, y2 As Double) As Double

        Dim sideX As Double = x2 - x1
        Dim sideY As Double = y2 - y1

        Return Math.Sqrt((sideX * sideX + sideY * sideY))

    End Function

    ''' <summary>
    ''' Same calculation as the six-argument overload, taking the coordinates from two Point3D
    ''' values; (0,0,0) to (1,2,2) gives 3.
    ''' </summary>
    Public Function Distance3D(ByRef pt1 As Point3D, ByRef pt2 As Point3D) As Double

        Dim dX As Double = pt2.X - pt1.X
        Dim dY As Double = pt2.Y - pt1.Y
        Dim dZ As Double = pt2.Z - pt1.Z

        Return Math.Sqrt(dX * dX + dY * dY + dZ * dZ)

    End Function

    Public Function Distance3D(x1 As Double, y1 As Double, z1 As Double, x2 As Double, y2 As Double, z2 As Double) As Double

        Dim dX As Double = x2 - x1
        Dim dY As Double = y2 - y1
        Dim dZ As Double = z2 - z1

        Return Math.Sqrt(dX * dX + dY * dY + dZ * dZ)

    End Function

    ''' <summary>
    ''' The Y difference is taken as start minus end so that, with screen coordinates where Y grows
    ''' downward, an angle counts counterclockwise as seen on screen. The result lies in −180..180
    ''' degrees; start (0,0) to end (0,−10), straight up on screen, gives atan2(10,0) = 90.
    ''' </summary>
    Public Function AngleBetweenPoints(start As System.Drawing.PointF, [end] As System.Drawing.PointF) As Double

        Dim angleThisLine As Double = Math.Atan2(start.Y - [end].Y, [end].X - start.X)

        ' Convert to degrees
        Return angleThisLine * m_Rad2Deg

    End Function

    ''' <summary>
    ''' Returns a bearing from ct to pt in 0..360 degrees: 0 points up on screen, and the angle
    ''' increases clockwise. Y is negated so that up becomes positive. With ct at (0,0), pt (10,0)
    ''' gives 90, pt (0,10) gives 180 and pt (−10,0) gives 270.
    ''' </summary>
    Public Function PointAngle(ByRef ct As System.Drawing.PointF, ByRef pt As System.Drawing.PointF) As Double


        '==========================
        'http://www.mathsisfun.com/algebra/trig-finding-angle-right-triangle.html
        'tan(angle) = Opposite / Adjacent

        Dim v As Object = New System.Drawing.PointF(pt.X - ct.X, -pt.Y - -ct.Y)
        Dim radians As Double
        Dim degrees As Double

        ' Picks the quadrant of v, then measures the offset from that quadrant's start angle (0,
        ' 90, 180 or 270). A zero divisor is harmless: 10/0 is +Infinity and Atan of that is 90°.
        ' Coincident points give 0/0 = NaN, so NaN is returned.
        If v.X >= 0 And v.Y >= 0 Then

            radians = Math.Atan((v.X / v.Y))
            degrees = GetDegree(radians)

        ElseIf v.X >= 0 And v.Y < 0 Then

            ' Example: v = (0,−10) gives Atan(−Infinity) = −90°, so 90 − (−90) = 180.
            Dim startAngle As Double = 90.0
            radians = Math.Atan((v.Y / v.X))
            degrees = startAngle - GetDegree(radians)

        ElseIf v.X < 0 And v.Y < 0 Then

            Dim startAngle As Double = 180.0
            radians = Math.Atan((v.X / v.Y))
            degrees = startAngle + GetDegree(radians)

        ElseIf v.X < 0 And v.Y >= 0 Then

            Dim startAngle As Double = 270.0
            radians = Math.Atan((v.Y / v.X))
            degrees = startAngle - GetDegree(radians)

        End If

        Return degrees

    End Function

    ''' <summary>
    ''' Converts text to bytes. Plain characters map to their code, and bracketed words map to one
    ''' byte each, so "A[cr lf]B" gives 65, 13, 10, 66. A Nothing input returns Nothing, and an
    ''' empty string returns an empty array.
    ''' </summary>
    Public Function MessageToBytes(ByVal InputString As String) As Byte()

        If InputString Is Nothing Then
            Return Nothing
        Else

            'The characters outside '[' and ']' are transmitted directly.
            'The words within '[' ']' are interpreted: dd decimal d00 - d255,
            'hh Hex h00 - hFF, or the mnemonics nul soh stx etx eot enq ack bel bs ht lf
            'vt ff cr so si dle dc1 dc2 dc3 dc4 nak syn etb can em sub esc fs gs rs us

            Dim ChrOut(InputString.Length) As Byte

            'output pointer
            Dim ptr As Integer = 0
            Dim charIn As Char
            Dim enableOut As Boolean
            Dim parseString As String
            Dim nextWordArray As String()
            Dim words As String()
            Dim word As String
            Dim nextWord As Integer
            Dim loop2 As Integer
            Dim Length As Integer
            Dim Length2 As Integer
            Dim charOut As String
            Dim hexValue As Integer
            Dim bytesOut As Byte()

            enableOut = True
            parseString = ""

            ' The Short counter makes CShort throw OverflowException for input longer than 32768
            ' characters.
            For loop1 As Short = 0 To CShort(InputString.Length - 1)   'loop until length RX Message
                charIn = CChar(InputString.Substring(loop1, 1))
                ' A "]" ends a token group even when no "[" preceded it. In that case the empty
                ' group yields nothing, and plain output stays enabled.
                If CStr(charIn) = "]" Then 'end of info
                    'process the parseString
                    'break parsestring into words
                    nextWordArray = parseString.Split(" "c)    'split the words up
                    Length = nextWordArray.Length - 1
                    ReDim words(Length)
                    Array.Clear(words, 0, Length)
                    nextWord = 0

                    For Each word In nextWordArray  'loop each word
                        words(nextWord) = word.Trim  'trim and remove spaces
                        nextWord += 1
                    Next

                    For loop2 = 0 To words.Length - 1  'loop until length nextWord
                        ' The decimal test is case-sensitive, so "D65" goes to the mnemonic Select
                        ' and is dropped. A decimal value above 255 makes Convert.ToByte throw
                        ' OverflowException.
                        If words(loop2).StartsWith("d") AndAlso IsNumeric(words(loop2).Substring(1)) Then   ' decimal
                            Dim charInt As Integer
                            charInt = CInt(words(loop2).Substring(1))
                            ChrOut(ptr) = Convert.ToByte(charInt)
                            ptr += 1
                        ElseIf words(loop2).StartsWith("h") AndAlso Integer.TryParse(words(loop2).Substring(1), System.Globalization.NumberStyles.HexNumber, Nothing, hexValue) Then   ' hexadecimal
                            charOut = words(loop2).Substring(1)
                            ChrOut(ptr) = Byte.Parse(charOut, _
                                System.Globalization.NumberStyles.HexNumber)
                            ptr += 1
                        Else 'Matched a mnemonic
                            ' Mnemonics are matched case-insensitively against the ASCII control
                            ' codes 0–31. An unrecognised word produces no byte and raises no
                            ' error.
                            Select Case words(loop2).ToLower()
                                Case "nul"
                                    ChrOut(ptr) = CByte(0)
                                    ptr += 1
                                Case "soh"
                                    ChrOut(ptr) = CByte(1)
                                    ptr += 1
                                Case "stx"
                                    ChrOut(ptr) = CByte(2)
                                    ptr += 1
                                Case "etx"
                                    ChrOut(ptr) = CByte(3)
                                    ptr += 1
                                Case "eot"
                                    ChrOut(ptr) = CByte(4)
                                    ptr += 1
                                Case "enq"
                                    ChrOut(ptr) = CByte(5)
                                    ptr += 1
                                Case "ack"
                                    ChrOut(ptr) = CByte(6)
                                    ptr += 1
                                Case "bel"
                                    ChrOut(ptr) = CByte(7)
                                    ptr += 1
                                Case "bs"
                                    ChrOut(ptr) = CByte(8)
                                    ptr += 1
                                Case "ht"
                                    ChrOut(ptr) = CByte(9)
                                    ptr += 1
                                Case "lf"
                                    ChrOut(ptr) = CByte(10)
                                    ptr += 1
                                Case "vt"
                                    ChrOut(ptr) = CByte(11)
                                    ptr += 1
                                Case "ff"
                                    ChrOut(ptr) = CByte(12)
                                    ptr += 1
                                Case "cr"
                                    ChrOut(ptr) = CByte(13)
                                    ptr += 1
                                Case "so"
                                    ChrOut(ptr) = CByte(14)
                                    ptr += 1
                                Case "si"
                                    ChrOut(ptr) = CByte(15)
                                    ptr += 1
                                Case "dle"
                                    ChrOut(ptr) = CByte(16)
                                    ptr += 1
                                Case "dc1"
                                    ChrOut(ptr) = CByte(17)
                                    ptr += 1
                                Case "dc2"
                                    ChrOut(ptr) = CByte(18)
                                    ptr += 1
                                Case "dc3"
                                    ChrOut(ptr) = CByte(19)
                                    ptr += 1
                                Case "dc4"
                                    ChrOut(ptr) = CByte(20)
                                    ptr += 1
                                Case "nak"
                                    ChrOut(ptr) = CByte(21)
                                    ptr += 1
                                Case "syn"
                                    ChrOut(ptr) = CByte(22)
                                    ptr += 1
                                Case "etb"
                                    ChrOut(ptr) = CByte(23)
                                    ptr += 1
                                Case "can"
                                    ChrOut(ptr) = CByte(24)
                                    ptr += 1
                                Case "em"
                                    ChrOut(ptr) = CByte(25)
                                    ptr += 1
                                Case "sub"
                                    ChrOut(ptr) = CByte(26)
                                    ptr += 1
                                Case "esc"
                                    ChrOut(ptr) = CByte(27)
                                    ptr += 1
                                Case "fs"
                                    ChrOut(ptr) = CByte(28)
                                    ptr += 1
                                Case "gs"
                                    ChrOut(ptr) = CByte(29)
                                    ptr += 1
                                Case "rs"
                                    ChrOut(ptr) = CByte(30)
                                    ptr += 1
                                Case "us"
                                    ChrOut(ptr) = CByte(31)
                                    ptr += 1
                            End Select
                        End If
                    Next   'now next nextword
                    ' Clearing the buffer here stops words from one bracket group leaking into the
                    ' next.
                    parseString = ""

                    'now begin again
                    enableOut = True

                ElseIf CStr(charIn) = "[" Then
                    ' A second "[" inside a group only re-disables output and is not kept as text.
                    ' If the input ends before a closing "]", the collected words are discarded.
                    enableOut = False
                Else
                    If enableOut = True Then
                        ' Convert.ToByte(Char) throws OverflowException for any character above
                        ' code 255, so only Latin-1 text passes through unbracketed.
                        ChrOut(ptr) = Convert.ToByte(charIn)
                        ptr += 1
                    Else
                        parseString += CStr(charIn)

                    End If

                End If


            Next  'loop1

            ' When nothing was written, ptr is 0, so ReDim with −1 creates an empty array and the
            ' copy moves zero bytes.
            Length2 = ptr - 1
            ReDim bytesOut(Length2)

            ' Trims the oversized working buffer to the ptr bytes actually produced.
            Array.Copy(ChrOut, bytesOut, ptr)

            Return bytesOut

        End If

    End Function

End Module
