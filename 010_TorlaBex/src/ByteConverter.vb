Imports System.Text

''' <summary>
''' The fields of the binary canvas command (UpdatePBLensMap), little-endian as the machine holds
''' them: Int32, Int16 and Single in 4, 2 and 4 bytes, a string as its Int32 length in characters
''' followed by its UTF-16 characters.
''' </summary>
Module ByteConverter

    Public Function AddInt(ByVal value As Integer) As Byte()
        Return BitConverter.GetBytes(value)
    End Function

    Public Function AddShort(ByVal value As Short) As Byte()
        Return BitConverter.GetBytes(value)
    End Function

    Public Function AddFloat(ByVal value As Single) As Byte()
        Return BitConverter.GetBytes(value)
    End Function

    Public Function AddString(ByVal value As String) As Byte()
        Dim bytes As New List(Of Byte)(BitConverter.GetBytes(value.Length))
        bytes.AddRange(Encoding.Unicode.GetBytes(value))
        Return bytes.ToArray()
    End Function

End Module
