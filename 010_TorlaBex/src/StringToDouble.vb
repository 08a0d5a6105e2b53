Partial Module loadSettings

    ''' <summary>
    ''' A number of a .wrp line, read with the thread's culture. When the file's decimal probe
    ''' showed that the file was written with decimal commas where this culture reads commas as
    ''' thousands marks (ReplaceCommaWithDot), the commas are turned into dots first, so "1,5"
    ''' gives 1.5 and not 15. Text that is no number throws.
    ''' </summary>
    Public Function StringToDouble(ByVal value As String) As Double
        If ReplaceCommaWithDot Then value = value.Replace(",", ".")
        Return CDbl(value)
    End Function

End Module
