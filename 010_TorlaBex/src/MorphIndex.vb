Partial Module SolvoTo

    ''' <summary>
    ''' A vertex coordinate or normal component as a 16-bit index: offset binary in 1/256 scene
    ''' units, so 0 gives 32768 (hi 128, lo 0), 1 gives 33024 and -1 gives 32512; values beyond
    ''' the range of about -128 to +128 are held at 0 and 65535.
    ''' </summary>
    Public Function ConvertToVertexIndexValue(ByVal value As Double) As Double
        Return Math.Max(0, Math.Min(65535, Math.Round(value * 256 + 32768)))
    End Function

    ''' <summary>A texture coordinate of 0 to 1 as a 16-bit index (0 to 65535), held in that range.</summary>
    Public Function ConvertToUVIndexValue(ByVal value As Double) As Double
        Return Math.Max(0, Math.Min(65535, Math.Round(value * 65535)))
    End Function

    ''' <summary>Splits a 16-bit index into its high and low byte: 33024 gives 129 and 0.</summary>
    Public Sub ConvertToHiLoValue(ByVal value As Double, ByRef hi As Byte, ByRef lo As Byte)
        Dim index As Integer = CInt(value)
        hi = CByte(index \ 256)
        lo = CByte(index Mod 256)
    End Sub

End Module
