Partial Module loadSettings

    ''' <summary>
    ''' A number of a .wrp line, read with the thread's culture. When the file's decimal probe
    ''' showed that the file was written with the other decimal mark than this culture's
    ''' (ReplaceCommaWithDot), the commas are turned into dots and the number is read with the
    ''' invariant culture, so "1,5" and "1.5" both give 1.5 and not 15, whichever mark this
    ''' culture uses. Text that is no number throws.
    ''' </summary>
    Public Function StringToDouble(ByVal value As String) As Double
        If ReplaceCommaWithDot Then Return Double.Parse(value.Replace(",", "."), Globalization.CultureInfo.InvariantCulture)
        Return CDbl(value)
    End Function

End Module
