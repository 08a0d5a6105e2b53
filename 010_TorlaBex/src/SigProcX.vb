''' <summary>
''' Alpha-beta filter for TrackingVector: alpha_beta(init, measured, x, v) starts at the measured
''' value when init is True, else predicts x + v and corrects x by Alpha_Gain and v by Beta_Gain
''' times the residual.
''' </summary>
Public Class SigProcX
    Public Alpha_Gain As Double
    Public Beta_Gain As Double

    Public Sub alpha_beta(ByVal init As Boolean, ByVal measured As Double, ByRef x As Double, ByRef v As Double)
        If init Then
            x = measured
            v = 0
            Exit Sub
        End If
        Dim predicted As Double = x + v
        Dim residual As Double = measured - predicted
        x = predicted + Alpha_Gain * residual
        v = v + Beta_Gain * residual
    End Sub
End Class
