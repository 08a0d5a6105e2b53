' Declares interop types for COM and for Windows bitmap header data, and holds one shared dialog
' reference. The interface is bound by its GUID with an IUnknown-only vtable, so its method order
' must match the native one.
Imports System.Runtime.InteropServices
Imports System.Windows.Forms

<ComImportAttribute(), GuidAttribute("29840822-5B84-11D0-BD3B-00A0C911CE86"), InterfaceTypeAttribute(ComInterfaceType.InterfaceIsIUnknown)> _
Interface ICreateDevEnum

    ''' <summary>
    ''' PreserveSig hands back the HRESULT as an Int32 instead of raising an exception, so callers
    ''' must test the result themselves.
    ''' </summary>
    <PreserveSig()> _
    Function CreateClassEnumerator( _
        <[In]()> ByRef type As Guid, _
        <Out()> ByRef enumMoniker As System.Runtime.InteropServices.ComTypes.IEnumMoniker, _
        <[In]()> ByVal flags As Int32) As Int32

End Interface


''' <summary>
''' Sequential layout with Pack 2 keeps the 40-byte native field order when the header is
''' marshalled: nine Integers and two Shorts.
''' </summary>
<StructLayout(LayoutKind.Sequential, Pack:=2), ComVisible(False)> _
Friend Structure BitmapInfoHeader
    Public Size As Integer
    Public Width As Integer
    Public Height As Integer
    Public Planes As Short
    Public BitCount As Short
    Public Compression As Integer
    Public ImageSize As Integer
    Public XPelsPerMeter As Integer
    Public YPelsPerMeter As Integer
    Public ColorsUsed As Integer
    Public ColorsImportant As Integer
End Structure


Module General
    Public toolbox As ToolboxDialog
End Module
