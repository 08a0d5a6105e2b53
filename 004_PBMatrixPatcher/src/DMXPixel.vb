''' <summary>
''' One cell of a fixture's pixel grid, keyed "x,y" (1-based) in DMXFixture's pixel list. It is
''' serializable because fixtures are cloned through BinaryFormatter.
''' </summary>
<Serializable()> Public Class DMXPixel
    ''' <summary>
    ''' First DMX channel of the pixel, counted from the fixture's start address.
    ''' </summary>
    Public ID As Integer
    ''' <summary>
    ''' -1 R, 0 RGB, 1 CMY, 2 RGBW.
    ''' </summary>
    Public ColorMode As Integer
    Public ChannelCount As Integer
    Public isUsed As Boolean
    Public isSelected As Boolean
    ''' <summary>
    ''' Cell in the fixture grid, 1-based.
    ''' </summary>
    Public Position As Point
    ''' <summary>
    ''' Cell in the patch, set by DMXFixture.CalculateDMXPixelLocationsInPatch.
    ''' </summary>
    Public LocationInPatch As Point
    ''' <summary>
    ''' Border flags set by DMXFixture.CheckBorders: True where the neighbour on that side is off
    ''' the grid or unused.
    ''' </summary>
    Public Left As Boolean
    Public Right As Boolean
    Public Top As Boolean
    Public Bottom As Boolean
End Class
