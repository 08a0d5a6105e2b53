' Declares Main's fixture view modes (patch or map) and its pointer input modes, plus UndoObject,
' which holds one fixture's index with position, size and angle for both patch and map views.
Partial Public Class Main
    Inherits System.Windows.Forms.Form

    Private Enum FixtureModes
        Patch
        Map
    End Enum


    Public Enum Inputmodes
        selectItem
        addItem
        moveItem
        rotateItem
        rotateGroup
        scaleItem
        scaleGroup
        dragall
        zoomall
        quickpatch
    End Enum
End Class
Public Class UndoObject
    Public FixtureIndex As Integer
    Public PosX As Double
    Public PosY As Double
    Public DrawingSize As Size
    Public Angle As Double
    Public MapPosX As Double
    Public MapPosY As Double
    Public MapDrawingSize As Size
    Public MapAngle As Double
End Class
