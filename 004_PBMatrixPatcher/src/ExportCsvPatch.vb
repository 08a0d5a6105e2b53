' Writes the DMX patch list as semicolon-separated ASCII to PixelPatch.csv in the startup folder:
' width and height rows, a column header, then one row per fixture. ExportMode and the ExportValue
' percentage are set on Main, and Invalidate is called after each row so the form can redraw
' progress.
Imports System.IO
Imports System.Text

Module ExportCsvPatch
    Public Sub ExportToCSV()
        Main.ExportValue = 0
        Main.ExportMode = True
        Dim CsvPath As String = Application.StartupPath & "\PixelPatch.csv"
        ' The writer opens in append mode, so an old file must be removed or new rows would follow
        ' its content.
        If My.Computer.FileSystem.FileExists(CsvPath) Then My.Computer.FileSystem.DeleteFile(CsvPath)
        Dim Exp As StreamWriter = My.Computer.FileSystem.OpenTextFileWriter(CsvPath, True, Encoding.ASCII)
        Exp.Write("Width;" & Main.PatchWidth & ";;;;" & vbCrLf)
        Exp.Write("Height;" & Main.PatchHeight & ";;;;" & vbCrLf)
        Exp.Write("Pixel;Colour;Subnet;ID;DMX;INV" & vbCrLf)

        Dim Counter As Integer = 1
        Dim SyncAdapterCheckList As New List(Of String)
        For Each FP As KeyValuePair(Of Integer, DMXFixture) In Main.DMXPatchList
            Exp.Write(FP.Value.GenerateFixtureString(SyncAdapterCheckList) & vbCrLf)
            ' With 3 fixtures, the second row gives 2/3*100 = 66.67.
            Main.ExportValue = Math.Round((Counter / Main.DMXPatchList.Count) * 100, 2)
            Main.Invalidate()
            Counter += 1
        Next

        Exp.Close()
        Main.ExportMode = False
        Main.Invalidate()
    End Sub

End Module
