Imports System.Globalization

Partial Module loadSettings

    ''' <summary>
    ''' A number of a .wrp line. The files are written with the writing machine's culture, so the
    ''' decimal mark may be a point or a comma: either is read, whatever the culture here
    ''' ("1.5" and "1,5" give 1.5, "-2,5E-05" gives -0.000025). Anything else throws.
    ''' </summary>
    Public Function StringToDouble(ByVal value As String) As Double
        Return Double.Parse(value.Trim.Replace(",", "."), NumberStyles.Float, CultureInfo.InvariantCulture)
    End Function

End Module
