''' <summary>
''' Turns yaw, pitch and distance readings in degrees into XYZ points and can copy two of them into
''' the toolbox camera fields. Any change to the height or to the first or second reading set runs
''' UpdateValues, which calls CalculateXYZ once for the lens point (1) and once for the target point
''' (2). The third and fourth sets are converted the same way, but only when their own inputs
''' change, so a later height change does not refresh them. The FOV button measures the angle at the
''' lens point between points 3 and 4. Apply writes whatever the output controls currently hold.
''' </summary>
Public Class YawPitchDistance_Location_Calculator

    Public resultvalue As Double = 0

    ' Apply the calculated lens and target positions to the camera
    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        Apply()
    End Sub

    ' Close the form without applying
    Private Sub Button2_Click(sender As Object, e As EventArgs) Handles Button2.Click
        Me.DialogResult = DialogResult.Cancel
        Me.Close()
    End Sub


    Private Sub Apply()
        ' The lens point becomes the camera position and the target point becomes the look-at
        ' point, and a value that fails IsNumeric leaves that toolbox field as it was.
        If IsNumeric(lx1.Value) Then General.toolbox.numCamX.Value = lx1.Value
        If IsNumeric(lY1.Value) Then General.toolbox.numCamY.Value = lY1.Value
        If IsNumeric(lZ1.Value) Then General.toolbox.numCamZ.Value = lZ1.Value
        If IsNumeric(lx2.Value) Then General.toolbox.numLookX.Value = lx2.Value
        If IsNumeric(ly2.Value) Then General.toolbox.numLookY.Value = ly2.Value
        If IsNumeric(lz2.Value) Then General.toolbox.numLookZ.Value = lz2.Value
    End Sub

    ' Projector lens measurement changed
    Private Sub Source_ValueChanged(sender As Object, e As EventArgs) Handles numY1.ValueChanged, numP1.ValueChanged, numD1.ValueChanged
        UpdateValues()
    End Sub


    ' Projector target measurement changed
    Private Sub Target_ValueChanged(sender As Object, e As EventArgs) Handles numY2.ValueChanged, numP2.ValueChanged, numD2.ValueChanged
        UpdateValues()
    End Sub

    ' Distometer height
    Private Sub numHeight_ValueChanged(sender As Object, e As EventArgs) Handles numHeight.ValueChanged
        UpdateValues()
    End Sub

    Private Sub UpdateValues()
        Dim tempX As Double
        Dim tempY As Double
        Dim tempZ As Double

        ' The temporaries are passed ByRef and reused for both calls, so a yaw outside 0 to 360 on
        ' the second call leaves x and z holding the first point's values.
        CalculateXYZ(Convert.ToDouble(numY1.Value), Convert.ToDouble(numP1.Value), Convert.ToDouble(numD1.Value), tempX, tempY, tempZ)

        lx1.Value = tempX
        lY1.Value = tempY
        lZ1.Value = tempZ


        CalculateXYZ(Convert.ToDouble(numY2.Value), Convert.ToDouble(numP2.Value), Convert.ToDouble(numD2.Value), tempX, tempY, tempZ)

        lx2.Value = tempX
        ly2.Value = tempY
        lz2.Value = tempZ

    End Sub

    ' Receives the Yaw Pitch Distance values returns the XYZ value
    Private Sub CalculateXYZ(ByVal Yaw As Double, ByVal Pitch As Double, ByVal Distance As Double, ByRef x As Double, ByRef y As Double, ByRef z As Double)
        ' Dividing by 57.29577951308232, the number of degrees per radian, converts to radians.
        ' Each quadrant branch works out to x = sin(yaw)·D and z = cos(yaw)·D, so yaw 0 points
        ' along +z and yaw 90 along +x. For example, yaw 120 and D 10 give num 30, so x = cos30·10
        ' ≈ 8.660 and z = −sin30·10 = −5. A yaw below 0 or above 360 matches no branch and leaves
        ' x and z unassigned here.
        Dim num As Double

        'calculate x and z
        If Yaw >= 0 And Yaw < 90 Then
            num = Yaw
            x = (Math.Sin(num / 57.29577951308232) * Distance)
            z = (Math.Cos(num / 57.29577951308232) * Distance)
        End If

        If Yaw >= 90 And Yaw < 180 Then
            num = Yaw - 90
            x = (Math.Cos(num / 57.29577951308232) * Distance)
            z = (-1 * (Math.Sin(num / 57.29577951308232) * Distance))
        End If

        If Yaw >= 180 And Yaw < 270 Then
            num = Yaw - 180
            x = (-1 * (Math.Sin(num / 57.29577951308232) * Distance))
            z = (-1 * (Math.Cos(num / 57.29577951308232) * Distance))
        End If

        If Yaw >= 270 And Yaw <= 360 Then
            num = Yaw - 270
            x = (-1 * (Math.Cos(num / 57.29577951308232) * Distance))
            z = (1 * (Math.Sin(num / 57.29577951308232) * Distance))
        End If

        'calculate y
        If Pitch > 0 Then
            y = Math.Sin(Pitch / 57.29577951308232) * Distance
            y = Convert.ToDouble(numHeight.Value) + y
        Else
            y = -1 * (Math.Sin(Pitch / 57.29577951308232) * Distance)
            y = Convert.ToDouble(numHeight.Value) - y
        End If
    End Sub

    ' FOV Calculator
    Private Sub numD3_ValueChanged(sender As Object, e As EventArgs) Handles numD3.ValueChanged, numP3.ValueChanged, numY3.ValueChanged
        Dim tempX As Double
        Dim tempY As Double
        Dim tempZ As Double
        ' This reads numHeight at call time, so point 3 keeps whatever height was set when its own
        ' readings last changed.
        CalculateXYZ(Convert.ToDouble(numY3.Value), Convert.ToDouble(numP3.Value), Convert.ToDouble(numD3.Value), tempX, tempY, tempZ)
        lx3.Value = tempX
        ly3.Value = tempY
        lz3.Value = tempZ
    End Sub

    Private Sub numD4_ValueChanged(sender As Object, e As EventArgs) Handles numD4.ValueChanged, numP4.ValueChanged, numY4.ValueChanged
        Dim tempX As Double
        Dim tempY As Double
        Dim tempZ As Double
        CalculateXYZ(Convert.ToDouble(numY4.Value), Convert.ToDouble(numP4.Value), Convert.ToDouble(numD4.Value), tempX, tempY, tempZ)
        lx4.Value = tempX
        ly4.Value = tempY
        lz4.Value = tempZ
    End Sub

    Private Sub btnFovCalc_Click(sender As Object, e As EventArgs) Handles btnFovCalc.Click
        Dim v1 As System.Windows.Media.Media3D.Vector3D
        Dim v2 As System.Windows.Media.Media3D.Vector3D

        ' Both vectors start at the lens point (1), so the angle is measured as seen from the
        ' projector lens.
        v1 = New System.Windows.Media.Media3D.Vector3D(Convert.ToDouble(lx3.Value) - Convert.ToDouble(lx1.Value), Convert.ToDouble(ly3.Value) - Convert.ToDouble(lY1.Value), Convert.ToDouble(lz3.Value) - Convert.ToDouble(lZ1.Value))

        v2 = New System.Windows.Media.Media3D.Vector3D(Convert.ToDouble(lx4.Value) - Convert.ToDouble(lx1.Value), Convert.ToDouble(ly4.Value) - Convert.ToDouble(lY1.Value), Convert.ToDouble(lz4.Value) - Convert.ToDouble(lZ1.Value))

        ' AngleBetween returns degrees, which are shown rounded to three decimals.
        Dim fov As Double = System.Windows.Media.Media3D.Vector3D.AngleBetween(v1, v2)
        lblFov.Text = fov.ToString("0.000")

    End Sub
End Class
