''' <summary>
''' Turns four tracked marker positions into the four corner handles of the TorlaBex warp grid.
''' NatNet fills m_wx, m_wy and m_wz. InitNatNetPoints then sorts the markers into corners by rank,
''' and once it succeeds TrackNatNetPoints follows each corner by matching it to the nearest new
''' marker. Both methods map the corners into grid units, write TorlaBex.InP, call calcmesh and
''' request a repaint at most once per short interval. m_OutPoints carries the corner order and the
''' last positions from one frame to the next.
''' </summary>
Module NatNetPointProcess

    ''' <summary>
    ''' Written by NatNet only for frames with exactly four unlabelled markers; indices 0 to 3.
    ''' </summary>
    Public m_wx(3) As Single
    Public m_wy(3) As Single
    Public m_wz(3) As Single

    Dim m_outx(3) As Int32
    Dim m_outy(3) As Int32
    Dim m_outz(3) As Int32

    Dim m_INPoints(3) As XYZVector2
    Dim m_OutPoints(3) As XYZVector2

    ''' <summary>
    ''' The Delta fields hold the movement since the previous frame; the counters are rank scratch
    ''' used only while sorting.
    ''' </summary>
    Private Structure XYZVector2
        Dim x As Double
        Dim y As Double
        Dim z As Double

        Dim DeltaX As Double
        Dim DeltaY As Double
        Dim DeltaZ As Double

        Dim LeftCounter As Integer
        Dim BottCounter As Integer
    End Structure

    Dim ax As Double
    Dim ay As Double
    Dim az As Double

    ''' <summary>
    ''' Shared by both entry points, so their repaint throttles interact.
    ''' </summary>
    Dim lasttime As DateTime = Now

    ''' <summary>
    ''' Multiplier on each corner's last per-frame movement, added to its position; 0 uses the
    ''' measured position as is.
    ''' </summary>
    Public NatNetPredictionFactor As Double = 0

    ''' <summary>
    ''' Returns True when the markers cannot be sorted into four distinct corners, which NatNet
    ''' keeps as its stateless flag. Returns False after writing the grid.
    ''' </summary>
    Public Function InitNatNetPoints() As Boolean
        For p = 0 To 3
            m_INPoints(p).x = m_wx(p)
            m_INPoints(p).y = m_wy(p)
            m_INPoints(p).z = m_wz(p)
        Next

        Dim TL As Integer = -1
        Dim TLT As Integer = -1
        Dim BL As Integer = -1
        Dim BLL As Integer = -1
        Dim BR As Integer = -1
        Dim BRR As Integer = -1
        Dim TR As Integer = -1
        Dim TRT As Integer = -1

        'Sort Points

        For pc = 0 To 3
            m_INPoints(pc).LeftCounter = 0
            m_INPoints(pc).BottCounter = 0
            ' A counter counts the points with an equal or larger coordinate, itself included. So
            ' the smallest x gets LeftCounter 4 and the largest gets 1, and likewise for y. Tied
            ' coordinates share a rank, which leaves some other rank variable at -1.
            For pci = 0 To 3
                If m_INPoints(pc).x <= m_INPoints(pci).x Then m_INPoints(pc).LeftCounter += 1
                If m_INPoints(pc).y <= m_INPoints(pci).y Then m_INPoints(pc).BottCounter += 1
            Next
            If m_INPoints(pc).LeftCounter = 4 Then BL = pc ' 1
            If m_INPoints(pc).LeftCounter = 3 Then BLL = pc ' 2
            If m_INPoints(pc).LeftCounter = 2 Then TLT = pc ' 3
            If m_INPoints(pc).LeftCounter = 1 Then TL = pc ' 4
            If m_INPoints(pc).BottCounter = 4 Then BR = pc ' 1
            If m_INPoints(pc).BottCounter = 3 Then BRR = pc ' 2
            If m_INPoints(pc).BottCounter = 2 Then TRT = pc ' 3
            If m_INPoints(pc).BottCounter = 1 Then TR = pc ' 4
        Next

        Dim TL_IC As Integer = -1
        Dim BL_IC As Integer = -1
        Dim BR_IC As Integer = -1
        Dim TR_IC As Integer = -1

        ' A corner is the point that falls in one half by x rank and in one half by y rank. TL_IC
        ' needs the two largest y and the two smallest x; BL_IC the two largest y and two largest
        ' x; BR_IC the two smallest y and two smallest x; TR_IC the two smallest y and two largest
        ' x.
        For pc = 0 To 3
            If ((TR = pc Or TRT = pc) And (BL = pc Or BLL = pc)) Then TL_IC = pc
            If ((TR = pc Or TRT = pc) And (TL = pc Or TLT = pc)) Then BL_IC = pc
            If ((BR = pc Or BRR = pc) And (BL = pc Or BLL = pc)) Then BR_IC = pc
            If ((BR = pc Or BRR = pc) And (TL = pc Or TLT = pc)) Then TR_IC = pc
        Next

        ' A diamond layout fails here. E.g. with (0,1), (1,0.1), (1.1,2) and (2,1.2), no point has
        ' both a top-two y rank and a bottom-two x rank, so TL_IC stays -1.
        If TL_IC = -1 Or BL_IC = -1 Or BR_IC = -1 Or TR_IC = -1 Then

            Return True

        Else

            m_OutPoints(0).x = m_INPoints(TL_IC).x
            m_OutPoints(0).y = m_INPoints(TL_IC).y
            m_OutPoints(0).z = m_INPoints(TL_IC).z

            m_OutPoints(1).x = m_INPoints(BL_IC).x
            m_OutPoints(1).y = m_INPoints(BL_IC).y
            m_OutPoints(1).z = m_INPoints(BL_IC).z

            m_OutPoints(2).x = m_INPoints(BR_IC).x
            m_OutPoints(2).y = m_INPoints(BR_IC).y
            m_OutPoints(2).z = m_INPoints(BR_IC).z

            m_OutPoints(3).x = m_INPoints(TR_IC).x
            m_OutPoints(3).y = m_INPoints(TR_IC).y
            m_OutPoints(3).z = m_INPoints(TR_IC).z


            ' The grid is taken as 16 units wide, with its height scaled by WarpHeight/WarpWidth.
            ' Positions are multiplied by 10 and shifted so 0 lands mid-width, and y is flipped
            ' around mid-height. E.g. with WarpWidth 5 and WarpHeight 4: block width 4, realHeight
            ' 12.8 and block height about 4.27, so x 0 maps to 2 and y 0 to 1.5.
            Dim realHeight As Double = TorlaBex.WarpHeight / TorlaBex.WarpWidth * 16
            Dim univBlockWidth As Double = 16 / (TorlaBex.WarpWidth - 1)
            Dim univBlockHeight As Double = realHeight / (TorlaBex.WarpHeight - 1)
            Dim iMult As Double = 10

            ' Output order 0 to 3 fills InP(0,0), InP(1,0), InP(0,1) and InP(1,1).
            TorlaBex.InP(0, 0).x = (m_OutPoints(0).x * iMult + 8) / univBlockWidth
            TorlaBex.InP(0, 0).y = -1 * (m_OutPoints(0).y * iMult - realHeight / 2) / univBlockHeight
            TorlaBex.InP(0, 0).z = m_OutPoints(0).z * iMult

            TorlaBex.InP(1, 0).x = (m_OutPoints(1).x * iMult + 8) / univBlockWidth
            TorlaBex.InP(1, 0).y = -1 * (m_OutPoints(1).y * iMult - realHeight / 2) / univBlockHeight
            TorlaBex.InP(1, 0).z = m_OutPoints(1).z * iMult

            TorlaBex.InP(0, 1).x = (m_OutPoints(2).x * iMult + 8) / univBlockWidth
            TorlaBex.InP(0, 1).y = -1 * (m_OutPoints(2).y * iMult - realHeight / 2) / univBlockHeight
            TorlaBex.InP(0, 1).z = m_OutPoints(2).z * iMult

            TorlaBex.InP(1, 1).x = (m_OutPoints(3).x * iMult + 8) / univBlockWidth
            TorlaBex.InP(1, 1).y = -1 * (m_OutPoints(3).y * iMult - realHeight / 2) / univBlockHeight
            TorlaBex.InP(1, 1).z = m_OutPoints(3).z * iMult

            ' calcmesh runs on every frame; only the repaint below is throttled.
            TorlaBex.calcmesh()

            ' A repaint is requested only when more than 10 ms have passed since the last one.
            If lasttime.AddMilliseconds(10) < Now Then
                lasttime = Now
                TorlaBex.Invalidate()
                TorlaBex.changesmade = True
            End If

            Return False


        End If


    End Function

    ''' <summary>
    ''' Relies on m_OutPoints from a successful InitNatNetPoints; NatNet calls it only while
    ''' m_PointsStateless is False.
    ''' </summary>
    Public Sub TrackNatNetPoints()


        For p = 0 To 3
            m_INPoints(p).x = m_wx(p)
            m_INPoints(p).y = m_wy(p)
            m_INPoints(p).z = m_wz(p)
        Next

        Dim closest As Double = 1000000
        Dim closestdev As Double
        Dim closestp As Integer



        ' Each previous corner independently takes the nearest new marker, so two corners can take
        ' the same marker in one frame. The delta records how far the chosen marker moved.
        For t = 0 To 3
            closest = 1000000

            For p = 0 To 3
                closestdev = calc3DLength(m_OutPoints(t), m_INPoints(p))
                If closestdev < closest Then
                    closest = closestdev
                    closestp = p
                End If
            Next

            m_OutPoints(t).DeltaX = m_INPoints(closestp).x - m_OutPoints(t).x
            m_OutPoints(t).DeltaY = m_INPoints(closestp).y - m_OutPoints(t).y
            m_OutPoints(t).DeltaZ = m_INPoints(closestp).z - m_OutPoints(t).z

            m_OutPoints(t).x = m_INPoints(closestp).x
            m_OutPoints(t).y = m_INPoints(closestp).y
            m_OutPoints(t).z = m_INPoints(closestp).z

        Next


        Dim realHeight As Double = TorlaBex.WarpHeight / TorlaBex.WarpWidth * 16
        Dim univBlockWidth As Double = 16 / (TorlaBex.WarpWidth - 1)
        Dim univBlockHeight As Double = realHeight / (TorlaBex.WarpHeight - 1)
        Dim iMult As Double = 10

        Dim predX As Double
        Dim predY As Double
        Dim predZ As Double


        ' Extrapolates by the last step and rounds to three decimals. E.g. x moving from 0.100 to
        ' 0.104 with factor 2 gives 0.112.
        predX = Math.Round((m_OutPoints(0).x + NatNetPredictionFactor * m_OutPoints(0).DeltaX), 3)
        predY = Math.Round((m_OutPoints(0).y + NatNetPredictionFactor * m_OutPoints(0).DeltaY), 3)
        predZ = Math.Round((m_OutPoints(0).z + NatNetPredictionFactor * m_OutPoints(0).DeltaZ), 3)

        TorlaBex.InP(0, 0).x = (predX * iMult + 8) / univBlockWidth
        TorlaBex.InP(0, 0).y = -1 * (predY * iMult - realHeight / 2) / univBlockHeight
        TorlaBex.InP(0, 0).z = predZ * iMult

        predX = Math.Round((m_OutPoints(1).x + NatNetPredictionFactor * m_OutPoints(1).DeltaX), 3)
        predY = Math.Round((m_OutPoints(1).y + NatNetPredictionFactor * m_OutPoints(1).DeltaY), 3)
        predZ = Math.Round((m_OutPoints(1).z + NatNetPredictionFactor * m_OutPoints(1).DeltaZ), 3)


        TorlaBex.InP(1, 0).x = (predX * iMult + 8) / univBlockWidth
        TorlaBex.InP(1, 0).y = -1 * (predY * iMult - realHeight / 2) / univBlockHeight
        TorlaBex.InP(1, 0).z = predZ * iMult

        predX = Math.Round((m_OutPoints(2).x + NatNetPredictionFactor * m_OutPoints(2).DeltaX), 3)
        predY = Math.Round((m_OutPoints(2).y + NatNetPredictionFactor * m_OutPoints(2).DeltaY), 3)
        predZ = Math.Round((m_OutPoints(2).z + NatNetPredictionFactor * m_OutPoints(2).DeltaZ), 3)


        TorlaBex.InP(0, 1).x = (predX * iMult + 8) / univBlockWidth
        TorlaBex.InP(0, 1).y = -1 * (predY * iMult - realHeight / 2) / univBlockHeight
        TorlaBex.InP(0, 1).z = predZ * iMult

        predX = Math.Round((m_OutPoints(3).x + NatNetPredictionFactor * m_OutPoints(3).DeltaX), 3)
        predY = Math.Round((m_OutPoints(3).y + NatNetPredictionFactor * m_OutPoints(3).DeltaY), 3)
        predZ = Math.Round((m_OutPoints(3).z + NatNetPredictionFactor * m_OutPoints(3).DeltaZ), 3)

        TorlaBex.InP(1, 1).x = (predX * iMult + 8) / univBlockWidth
        TorlaBex.InP(1, 1).y = -1 * (predY * iMult - realHeight / 2) / univBlockHeight
        TorlaBex.InP(1, 1).z = predZ * iMult

        TorlaBex.calcmesh()

        ' This path throttles at 2 ms instead of 10 ms and shares lasttime with InitNatNetPoints.
        If lasttime.AddMilliseconds(2) < Now Then
            lasttime = Now
            TorlaBex.Invalidate()
            TorlaBex.changesmade = True
        End If


    End Sub

    ''' <summary>
    ''' Euclidean distance that uses the module fields ax, ay and az as scratch. The square root is
    ''' never negative, so Abs leaves it unchanged.
    ''' </summary>
    Private Function calc3DLength(ByVal pointA As XYZVector2, ByVal pointB As XYZVector2) As Double

        ax = (pointA.x - pointB.x)
        ay = (pointA.y - pointB.y)
        az = (pointA.z - pointB.z)

        Return Math.Abs(Math.Sqrt((ax * ax) + (ay * ay) + (az * az)))

    End Function

End Module
