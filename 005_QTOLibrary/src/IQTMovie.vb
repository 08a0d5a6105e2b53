' Declares a COM interop interface for a movie object, extending IQTObject, whose properties and
' methods carry fixed dispatch IDs.
Imports System.Runtime.InteropServices

<ComImport, Guid("4ADDED78-C61F-4530-86BE-EE3E2E28B0F3"), TypeIdentifier>
Public Interface IQTMovie
    Inherits IQTObject
    <DispId(1019)> Property CanExport() As Boolean
    <DispId(1081)> Property Time() As Integer
    <DispId(1082)> Property TimeScale() As Integer
    ''' <summary>
    ''' Time is marshaled as a VARIANT; when omitted, Nothing is passed.
    ''' </summary>
    <DispId(10004)> Sub CopyFrame(<[In], MarshalAs(UnmanagedType.Struct)> Optional Time As Object = Nothing)
    <DispId(10008)> Sub Draw()
    <DispId(10021)> Sub Paste()
    <DispId(659457)> ReadOnly Property Tracks() As <MarshalAs(UnmanagedType.Interface)> QTTracks
End Interface
