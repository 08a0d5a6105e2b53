Module DeleteFixtureFromDisc
    Public Sub DeleteFixture(ByVal FixtureName As String)
        ' The path follows the current directory, not the startup folder. Missing files are
        ' ignored.
        Dim MfxPath As String = My.Computer.FileSystem.CurrentDirectory & "\data\matrixtypes\" & FixtureName & ".mfx"

        If My.Computer.FileSystem.FileExists(MfxPath) Then
            My.Computer.FileSystem.DeleteFile(MfxPath)
        End If

    End Sub
End Module
