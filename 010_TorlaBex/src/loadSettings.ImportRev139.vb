Imports System.IO

Partial Module loadSettings

    ''' <summary>
    ''' Revisions 139 to 192: the layout of revision 193 (with the custom screen position and size
    ''' after the stretch mode) without the per-object "show in renderer" line that 193 added after
    ''' each object's aspect factor; objects are then shown in the renderer.
    ''' </summary>
    Private Sub importRev139(ByRef loadfile As StreamReader, ByVal lfile As String, ignoreDisplayMode As Boolean)
        importRev193(loadfile, lfile, ignoreDisplayMode, False)
    End Sub

End Module
