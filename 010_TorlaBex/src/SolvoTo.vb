''' <summary>
''' Packs each morph point's position, normal and texture coordinates into 16-byte records, then
''' either sends the buffer through PBAutomation.AutoSetParamByteTuples or spreads it over the
''' pixels of a 2048 by 128 bitmap file. UpdateMorph does nothing unless SolvoToEnabled is set, and
''' SolvoToInterval throttles it. It asks TorlaBex to refresh DxPoints and DxUVs, encodes them into
''' the module-level myArr and sends only when m_ValueChanged was raised. ExportMorph builds the
''' same byte layout in a local buffer and writes four bytes per pixel. Both subs use the
''' module-level index fields as scratch space, so they must not run at the same time.
''' </summary>
Module SolvoTo

#Region "Vertex Morphing py SolvoTo"

    ''' <summary>
    ''' Site and device numbers passed unchanged to AutoSetParamByteTuples on every send.
    ''' </summary>
    Public SolvoToSiteID As Integer = 1
    Public SolvoToDeviceID As Integer = 1
    ''' <summary>
    ''' Parameter name handed to AutoSetParamByteTuples along with the buffer.
    ''' </summary>
    Public SolvoToParameter As String = "Warp|Warp"
    ''' <summary>
    ''' Minimum gap, in milliseconds, between sends that are not forced with overrideTimeCheck.
    ''' </summary>
    Public SolvoToInterval As Integer = 40
    ''' <summary>
    ''' Set when the module is initialised, so the first timed call is also held back until
    ''' SolvoToInterval has passed since then.
    ''' </summary>
    Private m_LastMorphDate As DateTime = Now
    Public SolvoToEnabled As Boolean = False
    ''' <summary>
    ''' Raised when any byte written in the current pass differs from what myArr held; it decides
    ''' whether UpdateMorph sends at all.
    ''' </summary>
    Private m_ValueChanged As Boolean = False

    ''' <summary>
    ''' Scratch values for the current point, overwritten for each point by both UpdateMorph and
    ''' ExportMorph.
    ''' </summary>
    Private indexX As Double
    Private indexY As Double
    Private indexZ As Double
    Private indexnX As Double
    Private indexnY As Double
    Private indexnZ As Double
    Private indexU As Double
    Private indexV As Double

    ''' <summary>
    ''' High and low bytes of the scratch values, filled through ConvertToHiLoValue and then copied
    ''' into the record.
    ''' </summary>
    Private indexXhi As Byte
    Private indexYhi As Byte
    Private indexZhi As Byte
    Private indexXlo As Byte
    Private indexYlo As Byte
    Private indexZlo As Byte
    Private indexUhi As Byte
    Private indexVhi As Byte
    Private indexUlo As Byte
    Private indexVlo As Byte
    Private indexnXhi As Byte = 128
    Private indexnYhi As Byte = 128
    Private indexnZhi As Byte = 128
    Private indexnXlo As Byte = 0
    Private indexnYlo As Byte = 0
    Private indexnZlo As Byte = 0

    ''' <summary>
    ''' Buffer sent by UpdateMorph, 16 bytes per point in the order the loops write them.
    ''' </summary>
    Private myArr() As Byte

    'Following sub updates the morph values at PB Sites
    Sub UpdateMorph(Optional ByVal overrideTimeCheck As Boolean = False)

        ' A forced call is also ignored while disabled; overrideTimeCheck bypasses only the
        ' interval.
        If SolvoToEnabled = False Then Return

        If overrideTimeCheck = False Then
            ' Returns until SolvoToInterval ms have passed since the last timed send. With 40 ms,
            ' a call at +25 ms returns and a call at +41 ms sends.
            If Now < m_LastMorphDate.AddMilliseconds(SolvoToInterval) Then Return
            ' The timestamp is updated only on timed calls, so a forced send does not delay the
            ' next timed one.
            m_LastMorphDate = Now
        End If

        ' Names containing "Mesh" take their points from GenerateMorphPoints and size the buffer
        ' from the grid resolution. Any other name uses Convert3DWarpToDXPointsForMorphTarget and
        ' sizes the buffer from DxPoints.
        If TorlaBex.CurrentMeshName.Contains("Mesh") = True Then
            ' A 10 by 10 resolution gives 11 × 11 = 121 points, or 1936 bytes. The loop below
            ' walks DxPoints, so it must hold exactly that many points. ReDim without Preserve
            ' creates a new zero-filled array on every call.
            ReDim myArr(((TorlaBex.ResolutionX + 1) * (TorlaBex.ResolutionY + 1) * 16) - 1)

            ' DxPoints and DxUVs have to be regenerated before the loop reads them.
            TorlaBex.GenerateMorphPoints(True, True)

            Dim ArrIdx As Integer = 0
            ' Cleared before the pass so that only this pass's writes can raise it.
            m_ValueChanged = False
            For dxPntsIdx As Integer = 0 To TorlaBex.DxPoints.Length - 1
                indexX = ConvertToVertexIndexValue(TorlaBex.DxPoints(dxPntsIdx).x)
                ConvertToHiLoValue(indexX, indexXhi, indexXlo)

                indexY = ConvertToVertexIndexValue(TorlaBex.DxPoints(dxPntsIdx).y)
                ConvertToHiLoValue(indexY, indexYhi, indexYlo)

                ' In this branch only z is negated; x and y are encoded as they are.
                indexZ = ConvertToVertexIndexValue(-TorlaBex.DxPoints(dxPntsIdx).z)
                ConvertToHiLoValue(indexZ, indexZhi, indexZlo)

                ' The normal is fixed at (0, 0, -1) for every point in this branch.
                indexnX = ConvertToVertexIndexValue(0.0)
                ConvertToHiLoValue(indexnX, indexnXhi, indexnXlo)

                indexnY = ConvertToVertexIndexValue(0.0)
                ConvertToHiLoValue(indexnY, indexnYhi, indexnYlo)

                indexnZ = ConvertToVertexIndexValue(-1.0)
                ConvertToHiLoValue(indexnZ, indexnZhi, indexnZlo)

                indexU = ConvertToUVIndexValue(TorlaBex.DxUVs(dxPntsIdx).u)
                ConvertToHiLoValue(indexU, indexUhi, indexUlo)

                indexV = ConvertToUVIndexValue(TorlaBex.DxUVs(dxPntsIdx).v)
                ConvertToHiLoValue(indexV, indexVhi, indexVlo)


                'Check if our value changed to set on PB site (to reduce amount of data send from client to PB server
                If myArr(ArrIdx) <> indexZhi Then
                    myArr(ArrIdx) = indexZhi
                    m_ValueChanged = True
                End If

                ArrIdx += 1

                If myArr(ArrIdx) <> indexYhi Then
                    myArr(ArrIdx) = indexYhi
                    m_ValueChanged = True
                End If

                ArrIdx += 1

                If myArr(ArrIdx) <> indexXhi Then
                    myArr(ArrIdx) = indexXhi
                    m_ValueChanged = True
                End If

                ArrIdx += 1

                If myArr(ArrIdx) <> indexUhi Then
                    myArr(ArrIdx) = indexUhi
                    m_ValueChanged = True
                End If

                ArrIdx += 1

                If myArr(ArrIdx) <> indexZlo Then
                    myArr(ArrIdx) = indexZlo
                    m_ValueChanged = True
                End If

                ArrIdx += 1

                If myArr(ArrIdx) <> indexYlo Then
                    myArr(ArrIdx) = indexYlo
                    m_ValueChanged = True
                End If

                ArrIdx += 1

                If myArr(ArrIdx) <> indexXlo Then
                    myArr(ArrIdx) = indexXlo
                    m_ValueChanged = True
                End If

                ArrIdx += 1

                If myArr(ArrIdx) <> indexUlo Then
                    myArr(ArrIdx) = indexUlo
                    m_ValueChanged = True
                End If

                ArrIdx += 1


                ' The second half of the record holds the normal bytes, with V placed in the
                ' fourth slot of each group.
                If myArr(ArrIdx) <> indexnZhi Then
                    myArr(ArrIdx) = indexnZhi
                    m_ValueChanged = True
                End If

                ArrIdx += 1

                If myArr(ArrIdx) <> indexnYhi Then
                    myArr(ArrIdx) = indexnYhi
                    m_ValueChanged = True
                End If

                ArrIdx += 1

                If myArr(ArrIdx) <> indexnXhi Then
                    myArr(ArrIdx) = indexnXhi
                    m_ValueChanged = True
                End If

                ArrIdx += 1

                If myArr(ArrIdx) <> indexVhi Then
                    myArr(ArrIdx) = indexVhi
                    m_ValueChanged = True
                End If

                ArrIdx += 1

                If myArr(ArrIdx) <> indexnZlo Then
                    myArr(ArrIdx) = indexnZlo
                    m_ValueChanged = True
                End If

                ArrIdx += 1

                If myArr(ArrIdx) <> indexnYlo Then
                    myArr(ArrIdx) = indexnYlo
                    m_ValueChanged = True
                End If

                ArrIdx += 1

                If myArr(ArrIdx) <> indexnXlo Then
                    myArr(ArrIdx) = indexnXlo
                    m_ValueChanged = True
                End If

                ArrIdx += 1

                If myArr(ArrIdx) <> indexVlo Then
                    myArr(ArrIdx) = indexVlo
                    m_ValueChanged = True
                End If

                ArrIdx += 1

            Next dxPntsIdx
        Else
            ' The size comes from DxPoints as it stands before the conversion call below, at 16
            ' bytes per point.
            ReDim myArr(((TorlaBex.DxPoints.Length) * 16) - 1)

            TorlaBex.Convert3DWarpToDXPointsForMorphTarget()

            Dim ArrIdx As Integer = 0
            m_ValueChanged = False
            For dxPntsIdx As Integer = 0 To TorlaBex.DxPoints.Length - 1
                ' Unlike the mesh branch, x, y and z are all negated here, while the normal stays
                ' fixed at (0, 0, -1).
                indexX = ConvertToVertexIndexValue(-TorlaBex.DxPoints(dxPntsIdx).x)
                ConvertToHiLoValue(indexX, indexXhi, indexXlo)

                indexY = ConvertToVertexIndexValue(-TorlaBex.DxPoints(dxPntsIdx).y)
                ConvertToHiLoValue(indexY, indexYhi, indexYlo)

                indexZ = ConvertToVertexIndexValue(-TorlaBex.DxPoints(dxPntsIdx).z)
                ConvertToHiLoValue(indexZ, indexZhi, indexZlo)

                indexnX = ConvertToVertexIndexValue(0.0)
                ConvertToHiLoValue(indexnX, indexnXhi, indexnXlo)

                indexnY = ConvertToVertexIndexValue(0.0)
                ConvertToHiLoValue(indexnY, indexnYhi, indexnYlo)

                indexnZ = ConvertToVertexIndexValue(-1.0)
                ConvertToHiLoValue(indexnZ, indexnZhi, indexnZlo)

                indexU = ConvertToUVIndexValue(TorlaBex.DxUVs(dxPntsIdx).u)
                ConvertToHiLoValue(indexU, indexUhi, indexUlo)

                indexV = ConvertToUVIndexValue(TorlaBex.DxUVs(dxPntsIdx).v)
                ConvertToHiLoValue(indexV, indexVhi, indexVlo)

                'Check if our value changed to set on PB site (to reduce amount of data send from client to PB server
                Try
                    If myArr(ArrIdx) <> indexZhi Then
                        myArr(ArrIdx) = indexZhi
                        m_ValueChanged = True
                    End If

                    ArrIdx += 1

                    If myArr(ArrIdx) <> indexYhi Then
                        myArr(ArrIdx) = indexYhi
                        m_ValueChanged = True
                    End If

                    ArrIdx += 1

                    If myArr(ArrIdx) <> indexXhi Then
                        myArr(ArrIdx) = indexXhi
                        m_ValueChanged = True
                    End If

                    ArrIdx += 1

                    If myArr(ArrIdx) <> indexUhi Then
                        myArr(ArrIdx) = indexUhi
                        m_ValueChanged = True
                    End If

                    ArrIdx += 1

                    If myArr(ArrIdx) <> indexZlo Then
                        myArr(ArrIdx) = indexZlo
                        m_ValueChanged = True
                    End If

                    ArrIdx += 1

                    If myArr(ArrIdx) <> indexYlo Then
                        myArr(ArrIdx) = indexYlo
                        m_ValueChanged = True
                    End If

                    ArrIdx += 1

                    If myArr(ArrIdx) <> indexXlo Then
                        myArr(ArrIdx) = indexXlo
                        m_ValueChanged = True
                    End If

                    ArrIdx += 1

                    If myArr(ArrIdx) <> indexUlo Then
                        myArr(ArrIdx) = indexUlo
                        m_ValueChanged = True
                    End If

                    ArrIdx += 1


                    If myArr(ArrIdx) <> indexnZhi Then
                        myArr(ArrIdx) = indexnZhi
                        m_ValueChanged = True
                    End If

                    ArrIdx += 1

                    If myArr(ArrIdx) <> indexnYhi Then
                        myArr(ArrIdx) = indexnYhi
                        m_ValueChanged = True
                    End If

                    ArrIdx += 1

                    If myArr(ArrIdx) <> indexnXhi Then
                        myArr(ArrIdx) = indexnXhi
                        m_ValueChanged = True
                    End If

                    ArrIdx += 1

                    If myArr(ArrIdx) <> indexVhi Then
                        myArr(ArrIdx) = indexVhi
                        m_ValueChanged = True
                    End If

                    ArrIdx += 1

                    If myArr(ArrIdx) <> indexnZlo Then
                        myArr(ArrIdx) = indexnZlo
                        m_ValueChanged = True
                    End If

                    ArrIdx += 1

                    If myArr(ArrIdx) <> indexnYlo Then
                        myArr(ArrIdx) = indexnYlo
                        m_ValueChanged = True
                    End If

                    ArrIdx += 1

                    If myArr(ArrIdx) <> indexnXlo Then
                        myArr(ArrIdx) = indexnXlo
                        m_ValueChanged = True
                    End If

                    ArrIdx += 1

                    If myArr(ArrIdx) <> indexVlo Then
                        myArr(ArrIdx) = indexVlo
                        m_ValueChanged = True
                    End If

                    ArrIdx += 1

                Catch ex As Exception
                End Try

            Next dxPntsIdx

        End If

        'Check if our value changed to set on PB site (to reduce amount of data send from client to PB server
        If m_ValueChanged = True Then
            ' Runs after either branch. It passes the record size 16, the first element and the
            ' total byte count, for example 1936 for a 10 by 10 grid.
            PBAutomation.AutoSetParamByteTuples(SolvoToSiteID, SolvoToDeviceID, SolvoToParameter, 16, myArr(0), myArr.Length)
        End If

    End Sub

    ''' <summary>
    ''' Builds the same 16-byte records as UpdateMorph and saves them as an image. It ignores
    ''' SolvoToEnabled and the interval, and it never calls AutoSetParamByteTuples.
    ''' </summary>
    Sub ExportMorph(ByVal filename As String, Optional ByVal ConvertFromDXFile As Boolean = False)

        ' This local array hides the module field, so exporting leaves UpdateMorph's buffer alone.
        ' The index fields are still shared.
        Dim myArr() As Byte

        If ConvertFromDXFile = False Then
            ReDim myArr(((TorlaBex.ResolutionX + 1) * (TorlaBex.ResolutionY + 1) * 16) - 1)
            TorlaBex.GenerateMorphPoints(True, True)
        Else
            ' With ConvertFromDXFile set, DxPoints is used as it already is, with no regeneration
            ' or conversion.
            ReDim myArr(((TorlaBex.DxPoints.Length) * 16) - 1)
        End If

        Dim ArrIdx As Integer = 0
        For dxPntsIdx As Integer = 0 To TorlaBex.DxPoints.Length - 1

            If ConvertFromDXFile = False Then
                indexX = ConvertToVertexIndexValue(TorlaBex.DxPoints(dxPntsIdx).x)
                ConvertToHiLoValue(indexX, indexXhi, indexXlo)

                indexY = ConvertToVertexIndexValue(TorlaBex.DxPoints(dxPntsIdx).y)
                ConvertToHiLoValue(indexY, indexYhi, indexYlo)

                ' No axis is negated on this path, unlike UpdateMorph's mesh branch, which negates
                ' z.
                indexZ = ConvertToVertexIndexValue(TorlaBex.DxPoints(dxPntsIdx).z)
                ConvertToHiLoValue(indexZ, indexZhi, indexZlo)

                indexnX = ConvertToVertexIndexValue(0.0)
                ConvertToHiLoValue(indexnX, indexnXhi, indexnXlo)

                indexnY = ConvertToVertexIndexValue(0.0)
                ConvertToHiLoValue(indexnY, indexnYhi, indexnYlo)

                indexnZ = ConvertToVertexIndexValue(-1.0)
                ConvertToHiLoValue(indexnZ, indexnZhi, indexnZlo)

            Else
                ' All three axes are negated here, and the normal comes from DxNormals instead of
                ' the fixed (0, 0, -1), so DxNormals must be at least as long as DxPoints.
                indexX = ConvertToVertexIndexValue(-1 * TorlaBex.DxPoints(dxPntsIdx).x)
                ConvertToHiLoValue(indexX, indexXhi, indexXlo)

                indexY = ConvertToVertexIndexValue(-1 * TorlaBex.DxPoints(dxPntsIdx).y)
                ConvertToHiLoValue(indexY, indexYhi, indexYlo)

                indexZ = ConvertToVertexIndexValue(-1 * TorlaBex.DxPoints(dxPntsIdx).z)
                ConvertToHiLoValue(indexZ, indexZhi, indexZlo)

                indexnX = ConvertToVertexIndexValue(TorlaBex.DxNormals(dxPntsIdx).x)
                ConvertToHiLoValue(indexnX, indexnXhi, indexnXlo)

                indexnY = ConvertToVertexIndexValue(TorlaBex.DxNormals(dxPntsIdx).y)
                ConvertToHiLoValue(indexnY, indexnYhi, indexnYlo)

                indexnZ = ConvertToVertexIndexValue(TorlaBex.DxNormals(dxPntsIdx).z)
                ConvertToHiLoValue(indexnZ, indexnZhi, indexnZlo)

            End If

            ' The UV bytes are encoded the same way on both paths.
            indexU = ConvertToUVIndexValue(TorlaBex.DxUVs(dxPntsIdx).u)
            ConvertToHiLoValue(indexU, indexUhi, indexUlo)

            indexV = ConvertToUVIndexValue(TorlaBex.DxUVs(dxPntsIdx).v)
            ConvertToHiLoValue(indexV, indexVhi, indexVlo)

            ' The write order must match UpdateMorph's record layout, because every four bytes
            ' become one pixel below.
            myArr(ArrIdx) = indexZhi
            ArrIdx += 1
            myArr(ArrIdx) = indexYhi
            ArrIdx += 1
            myArr(ArrIdx) = indexXhi
            ArrIdx += 1
            myArr(ArrIdx) = indexUhi
            ArrIdx += 1
            myArr(ArrIdx) = indexZlo
            ArrIdx += 1
            myArr(ArrIdx) = indexYlo
            ArrIdx += 1
            myArr(ArrIdx) = indexXlo
            ArrIdx += 1
            myArr(ArrIdx) = indexUlo
            ArrIdx += 1

            myArr(ArrIdx) = indexnZhi
            ArrIdx += 1
            myArr(ArrIdx) = indexnYhi
            ArrIdx += 1
            myArr(ArrIdx) = indexnXhi
            ArrIdx += 1
            myArr(ArrIdx) = indexVhi
            ArrIdx += 1
            myArr(ArrIdx) = indexnZlo
            ArrIdx += 1
            myArr(ArrIdx) = indexnYlo
            ArrIdx += 1
            myArr(ArrIdx) = indexnXlo
            ArrIdx += 1
            myArr(ArrIdx) = indexVlo
            ArrIdx += 1
        Next dxPntsIdx


        ' The image holds 2048 × 128 = 262,144 pixels, which is 1,048,576 bytes, or 65,536 points
        ' at four pixels each, 512 points per row.
        Using bmp As New System.Drawing.Bitmap(2048, 128)
            Dim fastBmp As New BitmapProcessing.FastBitmap(bmp)
            ' The lock is released in the Finally block, so the bitmap is unlocked before Save
            ' even when the loop throws.
            fastBmp.LockImage()
            Try

                Dim bytesByPix As Integer = Math.Round(myArr.Length / 4)
                Dim myB, myG, myR, myA As Byte
                Dim pixIdx As Integer = 0

                Dim myExit = False
                For y As Integer = 0 To 127
                    If myExit Then Exit For
                    For x As Integer = 0 To 2047

                        ' Bytes are read in B, G, R, A order, so a point's first pixel carries Zhi
                        ' in blue, Yhi in green, Xhi in red and Uhi in alpha. Point k starts at
                        ' pixel 4k; point 600 starts at pixel 2400, which is row 1, x 352.
                        myB = myArr(pixIdx)
                        pixIdx += 1
                        myG = myArr(pixIdx)
                        pixIdx += 1
                        myR = myArr(pixIdx)
                        pixIdx += 1
                        myA = myArr(pixIdx)
                        pixIdx += 1

                        fastBmp.SetPixel(x, y, Color.FromArgb(myA, myR, myG, myB))

                        ' The buffer length is a multiple of 16 and pixIdx grows by 4, so this
                        ' equality is reached exactly. myExit also stops the outer row loop, and
                        ' the remaining pixels are left as the new bitmap created them.
                        If pixIdx = myArr.Length Then
                            myExit = True
                            Exit For
                        End If

                    Next
                Next
            Finally
                fastBmp.UnlockImage()
            End Try

            ' Saving happens after the unlock and inside the Using block, so the bitmap is
            ' disposed only after the file has been written.
            bmp.Save(filename)
        End Using

    End Sub

#End Region

End Module
