Module DeleteFixtureFromDisc
    Public Sub DeleteFixture(ByVal FixtureName As String)
        ' The library lies under the startup folder, where SaveFixture writes it. Missing files are
        ' ignored.
        Dim MfxPath As String = Application.StartupPath & "\data\matrixtypes\" & FixtureName & ".mfx"

        If My.Computer.FileSystem.FileExists(MfxPath) Then
            My.Computer.FileSystem.DeleteFile(MfxPath)
        End If

    End Sub
End Module
