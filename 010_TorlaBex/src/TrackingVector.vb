' Holds input, current, delta and smoothed X, Y and Z values for one tracked point. It can also
' hold SigProcX filters for X and Y, both set up from a single damping value.
Imports MathLibX

Public Class TrackingVector

    Private ID As Point

    '=====================================================================================
    'Signal Processing Variables
    '=====================================================================================
    Public SigProcPX As SigProcX
    Public SigProcPY As SigProcX

    Public m_AlphaPX As Double
    Public m_AlphaPY As Double

    Public m_BetaPX As Double
    Public m_BetaPY As Double

    Private m_SigProcDamping As Double

    ''' <summary> Property: SigProcDamping
    ''' </summary>  
    Public Property SigProcDamping As Double
        Set(ByVal value As Double)
            m_SigProcDamping = value
            SigProcPX.Alpha_Gain = m_SigProcDamping
            SigProcPX.Beta_Gain = m_SigProcDamping / 2
            SigProcPY.Alpha_Gain = m_SigProcDamping
            SigProcPY.Beta_Gain = m_SigProcDamping / 2
        End Set
        Get
            Return m_SigProcDamping
        End Get
    End Property

    Public InX As Double
    Public InY As Double
    Public InZ As Double

    Public CurrentX As Double
    Public CurrentY As Double
    Public CurrentZ As Double

    Public CurrentDeltaX As Double
    Public CurrentDeltaY As Double
    Public CurrentDeltaZ As Double

    Public SmoothX As Double
    Public SmoothY As Double
    Public SmoothZ As Double

    Public Sub New(ByVal hasdamping As Boolean)
        If hasdamping Then
            SigProcPX = New SigProcX
            SigProcPY = New SigProcX
            ' Damping is applied before alpha_beta runs, so both filters already carry their
            ' gains.
            Me.SigProcDamping = 1
            SigProcPX.alpha_beta(True, 0, Me.m_AlphaPX, Me.m_BetaPX)
            SigProcPY.alpha_beta(True, 0, Me.m_AlphaPY, Me.m_BetaPY)
        End If
    End Sub
End Class
