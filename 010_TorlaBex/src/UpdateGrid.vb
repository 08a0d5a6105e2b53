''' <summary>
''' Changes the grid to nxValue by nyvalue points. Per-point offsets are cleared before the surface
''' is rebuilt, and the work is marked as changed.
''' </summary>
Module UpdateGrid

    Public Sub UpdateNXY(ByVal nxValue As Int32, ByVal nyvalue As Int32, Optional ByVal offset As Boolean = True, Optional ByVal aspectfactor As Double = 1, Optional ByVal useDims As Boolean = False, Optional ByVal iWidth As Double = 16, Optional ByVal iHeight As Double = 12)
        TorlaBex.deselectInP()
        TorlaBex.NX = nxValue
        TorlaBex.NY = nyvalue
        ' The reset covers the whole ResolutionX by ResolutionY range, bounds included, not just
        ' the new NX by NY size.
        For nx2 = 0 To TorlaBex.ResolutionX
            For ny2 = 0 To TorlaBex.ResolutionY
                TorlaBex.OutP(nx2, ny2).xoffset = 0
                TorlaBex.OutP(nx2, ny2).yoffset = 0
                TorlaBex.OutP(nx2, ny2).NotInUse = False
            Next
        Next
        TorlaBex.initsurface(offset, aspectfactor, useDims, iWidth, iHeight)
        TorlaBex.Invalidate()
        TorlaBex.changesmade = True
        TorlaBex.exitwithsave = True
    End Sub

End Module
