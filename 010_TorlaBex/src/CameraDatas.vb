''' <summary>
''' A camera pose handed to and filled by the calibrations (ExecutePosit, DoCoPlanarCameraPoseEstimation,
''' DoCalibrateCam3DPoseAndLensCalculation): position, look-at point, roll, field of view and lens shift.
''' </summary>
Public Class CameraDatas
    Public CamX As Double
    Public CamY As Double
    Public CamZ As Double
    Public CamLookX As Double
    Public CamLookY As Double
    Public CamLookZ As Double
    Public CamRoll As Double
    Public CamFov As Double
    Public CamOffsetX As Double
    Public CamOffsetY As Double
End Class
