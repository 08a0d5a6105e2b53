''' <summary>
''' A function without arguments that returns a T; Main hands one to Control.Invoke to read a control's
''' value on the UI thread.
''' </summary>
Public Delegate Function ResultProducer(Of T)() As T
