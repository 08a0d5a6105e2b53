''' <summary>
''' Parses binary motion-capture datagrams one at a time. It walks a shared read index through the
''' byte array and reads values with BitConverter in machine byte order. Only frames whose message
''' ID is 7 are parsed. Labelled marker sets are skipped over, and the unlabelled markers are kept
''' only when exactly four arrive. Those four go into the m_wx, m_wy and m_wz arrays of
''' NatNetPointProcess, and a flag decides whether InitNatNetPoints or TrackNatNetPoints handles
''' them. Any frame without four markers makes the next four-marker frame re-run the corner sort.
''' </summary>
Module NatNet

    Public NatNetReceiver As UDPConnection

    ' SDK version
    Dim m_major As Integer = 2

    Dim m_X As Double
    Dim m_Y As Double
    Dim m_Z As Double
    Dim m_Yaw As Double
    Dim m_Pitch As Double
    Dim m_Roll As Double

    Private m_MessageID As Integer
    Private m_ByteCount As Integer
    Private m_readindex As Integer

    ' frame of mocap data
    Dim m_FrameNumber As Integer
    Private m_TrackablesCount As Integer
    Private m_OthermarkersCount As Integer

    ' subroutine variables
    Dim m_ID As Integer
    Dim m_fx As Single
    Dim m_fy As Single
    Dim m_fz As Single
    Dim m_qx As Single
    Dim m_qy As Single
    Dim m_qz As Single
    Dim m_qw As Single

    ' misc
    Dim m_nDataBytes As Integer
    Dim m_Markers As Integer
    Dim m_nRigidBodies As Integer
    Dim m_nRigidMarkers As Integer
    Dim m_nBytes As Integer
    Dim m_PointsStateless As Boolean = True

    ''' <summary>
    ''' Every read is guarded by CanRead, so a short or truncated datagram ends parsing silently at
    ''' whatever point was reached. Module fields keep their last values between calls.
    ''' </summary>
    Public Sub NatNetNewMessage(ByVal pData() As Byte)

        ' Initialize byte read index
        m_readindex = 0

        ' First 2 Bytes is message ID

        If Not CanRead(pData, 2) Then Exit Sub

        m_MessageID = 0
        m_MessageID = System.BitConverter.ToInt16(pData, m_readindex)
        m_readindex += 2

        ' frame of data
        If m_MessageID = 7 Then

            ' Ten bytes cover the size, frame number and set count read below, so one check guards
            ' all three.
            If Not CanRead(pData, 10) Then Exit Sub

            ' next 2 Bytes is message size
            m_ByteCount = System.BitConverter.ToUInt16(pData, m_readindex)
            m_readindex += 2

            ' frame number (4 bytes)
            m_FrameNumber = System.BitConverter.ToInt32(pData, m_readindex)
            m_readindex += 4

            ' count number of data sets to parse
            m_TrackablesCount = System.BitConverter.ToInt32(pData, m_readindex)
            m_readindex += 4

            ' parse through data
            For i = 0 To m_TrackablesCount - 1

                ' loop through all marker model labels
                While (CanRead(pData, 1) AndAlso pData(m_readindex) <> 0)
                    ' read marker model labels
                    m_readindex += 1
                End While

                ' increment 1 byte past end of label string
                m_readindex += 1

                ' Markers section
                If Not CanRead(pData, 4) Then Exit Sub
                ' Reached only when four bytes remain. A label with no zero byte leaves the index
                ' one past the array end, so the check just above ends parsing instead.
                m_Markers = System.BitConverter.ToInt32(pData, m_readindex)
                m_readindex += 4

                For j = 0 To m_Markers - 1

                    If Not CanRead(pData, 12) Then Exit Sub

                    ' x
                    m_fx = System.BitConverter.ToSingle(pData, m_readindex)
                    m_readindex += 4

                    ' y
                    m_fy = System.BitConverter.ToSingle(pData, m_readindex)
                    m_readindex += 4

                    ' z
                    m_fz = System.BitConverter.ToSingle(pData, m_readindex)
                    m_readindex += 4

                Next

            Next

            ' unlabeled markers
            If Not CanRead(pData, 4) Then Exit Sub
            ' This count decides between capturing corners and resetting the tracking state.
            m_OthermarkersCount = System.BitConverter.ToInt32(pData, m_readindex)
            m_readindex += 4

            ' The corner arrays are filled only once all four markers are known to be present.
            If m_OthermarkersCount = 4 AndAlso Not CanRead(pData, 4 * 12) Then Exit Sub


            For i = 0 To m_OthermarkersCount - 1

                If Not CanRead(pData, 12) Then Exit Sub

                ' x
                m_fx = System.BitConverter.ToSingle(pData, m_readindex)
                m_readindex += 4

                ' y
                m_fy = System.BitConverter.ToSingle(pData, m_readindex)
                m_readindex += 4

                ' z
                m_fz = System.BitConverter.ToSingle(pData, m_readindex)
                m_readindex += 4

                ' Here i runs 0 to 3, matching the four-element corner arrays; any other count
                ' leaves them untouched.
                If m_OthermarkersCount = 4 Then
                    m_wx(i) = m_fx
                    m_wy(i) = m_fy
                    m_wz(i) = m_fz
                End If

            Next

            ' m_PointsStateless holds the return value of InitNatNetPoints. It stays True while no
            ' valid corner order has been found, so the next four-marker frame sorts again. False
            ' switches later frames to nearest-point tracking.
            If m_OthermarkersCount = 4 Then
                If m_PointsStateless Then
                    m_PointsStateless = InitNatNetPoints()
                Else
                    TrackNatNetPoints()
                End If
            Else
                ' Losing the four-marker set forces a fresh sort when four markers next arrive.
                m_PointsStateless = True
            End If


        End If

    End Sub

    Private Function CanRead(ByVal pData() As Byte, ByVal count As Integer) As Boolean

        ' True when count bytes remain from the read index. E.g. with length 20 and index 10,
        ' count 10 passes but count 12 fails, since 10 > 20 - 12.
        Return pData IsNot Nothing AndAlso m_readindex >= 0 AndAlso m_readindex <= pData.Length - count

    End Function

    ''' <summary>
    ''' Scales radians by 180/pi, e.g. pi/2 gives 90; the ByRef argument is only read.
    ''' </summary>
    Private Function RadiansToDegrees(ByRef dRads As Double) As Double

        Return dRads * (180 / Math.PI)

    End Function


    ''' <summary>
    ''' Converts a unit quaternion to yaw, pitch and roll in radians. test equals half the sine of
    ''' pitch, so Asin(2*test) stays within plus or minus pi/2.
    ''' </summary>
    Private Sub QuaternionToEuler(qx As Double, qy As Double, qz As Double, qw As Double, ByRef yaw As Double, ByRef pitch As Double, ByRef roll As Double)

        Dim test As Double = qx * qy + qz * qw
        ' Near plus or minus 90 degrees of pitch, yaw and roll cannot be separated. So pitch is
        ' fixed at the pole, roll at 0, and all rotation goes into yaw.
        If test > 0.499 Then ' singularity at north pole
            yaw = 2 * Math.Atan2(qx, qw)
            pitch = Math.PI / 2
            roll = 0
            Exit Sub
        End If

        If test < -0.499 Then ' singularity at south pole
            yaw = -2 * Math.Atan2(qx, qw)
            pitch = -Math.PI / 2
            roll = 0
            Exit Sub
        End If

        Dim sqx As Double = qx * qx
        Dim sqy As Double = qy * qy
        Dim sqz As Double = qz * qz

        yaw = Math.Atan2(2 * qy * qw - 2 * qx * qz, 1 - 2 * sqy - 2 * sqz)
        pitch = Math.Asin(2 * test)
        roll = Math.Atan2(2 * qx * qw - 2 * qy * qz, 1 - 2 * sqx - 2 * sqz)

    End Sub

End Module
