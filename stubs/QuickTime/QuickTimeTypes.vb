' Stand-in for two types of QuickTime's COM type library (QTOLibrary), which can't be had here:
' the base interface of IQTMovie and the type of its Tracks property, in their plainest form.
Public Interface IQTObject
End Interface

Public Interface QTTracks
End Interface
