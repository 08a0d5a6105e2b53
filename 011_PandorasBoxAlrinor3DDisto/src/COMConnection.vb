' Wraps a System.IO.Ports.SerialPort so callers can configure it from text settings, open and
' close it, write raw bytes and receive incoming bytes as NewMessage events. Received data flows
' from the port's DataReceived handler, or under Mono from a polling thread, through
' RaiseNewMessageEvent. That method drops the data unless the port is open and marshals it onto
' the thread of the ISynchronizeInvoke given to the constructor. Status text takes a similar
' marshalling path through RaiseStatusEvent. The settings from the last successful start or from
' SetConnection are kept so RestartConnection can reopen the port with them.
Imports System
Imports System.Windows.Forms
Imports System.IO
Imports System.IO.Ports
Imports System.Threading
Imports System.Collections
Imports System.ComponentModel
Imports System.Security


Public Class COMConnection


  ''' <summary>
  ''' Replaced with a new instance on each StartConnection and Nothing until the first one, so the
  ''' send, receive and message paths check it first.
  ''' </summary>
  Public serialPort As System.IO.Ports.SerialPort


  'Data in File and SerialPort
  Dim m_OutputByteQue As New Queue
  Dim m_InputByteQue As New Queue


  ''' <summary>
  ''' Holds "Started" after a successful open and "Stopped" after StopConnection or a failed start.
  ''' </summary>
  Public State As String = "Stopped"

  Private m_StopCOMConnection As Boolean
  ''' <summary>
  ''' Target for marshalling events, such as a form; when Nothing, events are raised on whatever
  ''' thread produced them.
  ''' </summary>
  Private m_sync As ISynchronizeInvoke

  Public Event StatusInfo As Action(Of String)
  Public Event NewMessage As Action(Of Byte())


  ''' <summary>
  ''' Settings kept as the given text, reused by RestartConnection and for the port name in status
  ''' messages.
  ''' </summary>
  Dim m_PortName As String
  Dim m_BaudRate As String
  Dim m_Parity As String
  Dim m_DataBits As String
  Dim m_StopBits As String
  Dim m_FlowControl As String


  Public Sub FlushInBuffer()
    serialPort.DiscardInBuffer()
  End Sub

  Public Sub RaiseStatusEvent(ByVal Info As String)
    ' Invoke blocks until the handlers have run on the target thread, unlike the message path,
    ' which queues with BeginInvoke.
    If m_sync Is Nothing OrElse Not m_sync.InvokeRequired Then
      ' No marshalling required. Just raise the event
      RaiseEvent StatusInfo(Info)
    Else
      ' Marshall the event invocation to the main thread
      If StatusInfoEvent IsNot Nothing Then
        Dim args() As Object = New Object() {Info}
        Try
          m_sync.Invoke(StatusInfoEvent, args)
        Catch
          ' Just absorb any exceptions from the called method
        End Try
      End If
    End If
  End Sub

  ''' <summary>
  ''' Bytes fed in here take the same route as port data, so they are dropped unless the port is
  ''' open.
  ''' </summary>
  Public Sub InjectMessage(ByVal Bytes() As Byte)
    RaiseNewMessageEvent(Bytes)
  End Sub

  Private Sub RaiseNewMessageEvent(ByVal Bytes() As Byte)

    ' Messages are delivered only while a port is open, so data read after a close never reaches
    ' handlers.
    If serialPort Is Nothing OrElse Not serialPort.IsOpen Then
      Exit Sub
    End If

    Try
      If m_sync IsNot Nothing AndAlso m_sync.InvokeRequired Then
      Else
      End If
    Catch ex As Exception
      Exit Sub
    End Try

    ' Example: with a form as m_sync and data read on the port's worker thread, InvokeRequired is
    ' True and the event is queued to the form's thread.
    If m_sync Is Nothing OrElse Not m_sync.InvokeRequired Then
      ' No marshalling required. Just raise the event
      RaiseEvent NewMessage(Bytes)
    Else
      ' Marshall the event invocation to the main thread
      If NewMessageEvent IsNot Nothing Then
        Try
          ' BeginInvoke does not wait for the UI thread, which may itself be waiting for this one
          ' (SerialPort.Close waits for its event thread); messages still arrive in order.
          m_sync.BeginInvoke(New Action(Sub()
                                          Try
                                            RaiseEvent NewMessage(Bytes)
                                          Catch ex As Exception
                                            ' Just absorb any exceptions from the called method
                                          End Try
                                        End Sub), Nothing)
        Catch ex As Exception
          ' The UI thread's window is gone: the message is dropped
        End Try
      End If
    End If
  End Sub

  Public Sub New(ByVal sync As ISynchronizeInvoke)

    m_sync = sync
  End Sub


  ''' <summary>
  ''' Only announces a stop; the port itself is left as it is.
  ''' </summary>
  Public Sub RaiseStopEvent()
    RaiseStatusEvent("COM Connection stopped on Port " & m_PortName)
  End Sub


  Public Function StopConnection() As Boolean
    Try
      ' Handlers are detached before Close so no further data reaches this object while the port
      ' shuts down. If serialPort is Nothing, accessing it throws, and the function returns False
      ' with State unchanged.
      RemoveHandler serialPort.DataReceived, AddressOf DataReceived
      RemoveHandler serialPort.Disposed, AddressOf PortDisposed
      RemoveHandler serialPort.ErrorReceived, AddressOf ErrorReceived
      RemoveHandler serialPort.PinChanged, AddressOf PinChangedReceived
      serialPort.Close()
      State = "Stopped"
      RaiseStatusEvent("COM Connection stopped on Port " & m_PortName)
      Return True
    Catch ex As Exception
      Return False
    End Try
  End Function

  ''' <summary>
  ''' Bytes are silently discarded when no port exists or the port is closed; write errors from an
  ''' open port propagate to the caller.
  ''' </summary>
  Public Sub COMSendBytes(bytes() As Byte)
    If (Not serialPort Is Nothing) Then
      If serialPort.IsOpen Then
        serialPort.Write(bytes, 0, bytes.Length)
      End If
    End If
  End Sub

  ''' <summary>
  ''' Only records settings for a later RestartConnection and does not touch an open port.
  ''' </summary>
  Public Sub SetConnection(ByVal PortName As String, ByVal BaudRate As String, ByVal Parity As String, ByVal DataBits As String, ByVal StopBits As String, ByVal FlowControl As String)
    m_PortName = PortName
    m_BaudRate = BaudRate
    m_Parity = Parity
    m_DataBits = DataBits
    m_StopBits = StopBits
    m_FlowControl = FlowControl
  End Sub

  'Neue Methode
  Public Sub StartConnection(ByVal PortName As String, ByVal BaudRate As String, ByVal Parity As String, ByVal DataBits As String, ByVal StopBits As String, ByVal FlowControl As String)
    Try
      ' Any previous port is closed before a new one replaces it.
      If Not serialPort Is Nothing Then
        serialPort.Close()
      End If

      serialPort = New System.IO.Ports.SerialPort(PortName)
      serialPort.PortName = PortName

      ' A value not among the listed rates leaves the SerialPort's default baud rate in place; the
      ' Select Case blocks below treat unlisted values the same way.
      Select Case BaudRate
        Case 110
          serialPort.BaudRate = 110
        Case 300
          serialPort.BaudRate = 300
        Case 1200
          serialPort.BaudRate = 1200
        Case 2400
          serialPort.BaudRate = 2400
        Case 4800
          serialPort.BaudRate = 4800
        Case 9600
          serialPort.BaudRate = 9600
        Case 19200
          serialPort.BaudRate = 19200
        Case 38400
          serialPort.BaudRate = 38400
        Case 57600
          serialPort.BaudRate = 57600
        Case 115200
          serialPort.BaudRate = 115200
        Case 230400
          serialPort.BaudRate = 230400
        Case 460800
          serialPort.BaudRate = 460800
        Case 921600
          serialPort.BaudRate = 921600

      End Select

      Select Case Parity
        Case "Even"
          serialPort.Parity = System.IO.Ports.Parity.Even

        Case "Odd"
          serialPort.Parity = System.IO.Ports.Parity.Odd

        Case "None"
          serialPort.Parity = System.IO.Ports.Parity.None

        Case "Mark"
          serialPort.Parity = System.IO.Ports.Parity.Mark

        Case "Space"
          serialPort.Parity = System.IO.Ports.Parity.Space

      End Select

      Select Case DataBits
        Case 5
          serialPort.DataBits = 5

        Case 6
          serialPort.DataBits = 6


        Case 7
          serialPort.DataBits = 7

        Case 8
          serialPort.DataBits = 8

      End Select

      Select Case StopBits
        Case "1"
          serialPort.StopBits = System.IO.Ports.StopBits.One

        Case "1.5"
          serialPort.StopBits = System.IO.Ports.StopBits.OnePointFive

        Case "2"
          serialPort.StopBits = System.IO.Ports.StopBits.Two

      End Select

      Select Case FlowControl
        Case "None"
          serialPort.Handshake = System.IO.Ports.Handshake.None

        Case "Xon/Xoff"
          serialPort.Handshake = System.IO.Ports.Handshake.XOnXOff

      End Select

      AddHandler serialPort.DataReceived, AddressOf DataReceived
      AddHandler serialPort.Disposed, AddressOf PortDisposed
      AddHandler serialPort.ErrorReceived, AddressOf ErrorReceived
      AddHandler serialPort.PinChanged, AddressOf PinChangedReceived


      serialPort.Open()
      ' Mono never raises DataReceived, so there a background thread hands on what arrives.
      If Type.GetType("Mono.Runtime") IsNot Nothing Then
        ' The local copy ties the thread to this port, so when a later StartConnection closes it,
        ' the loop ends instead of reading from the replacement.
        Dim port As System.IO.Ports.SerialPort = serialPort
        Dim reader As New Thread(Sub()
                                   Try
                                     While port.IsOpen
                                       ' Polls every 10 ms, and Nothing is passed because
                                       ' DataReceived does not use its event args.
                                       If port.BytesToRead > 0 Then DataReceived(port, Nothing)
                                       Thread.Sleep(10)
                                     End While
                                   Catch ex As Exception
                                     ' The port was closed between the two checks.
                                   End Try
                                 End Sub)
        reader.IsBackground = True
        reader.Start()
      End If

      ' Settings are stored only after Open succeeds, so a failed start leaves RestartConnection
      ' using the previous settings.
      m_PortName = PortName
      m_BaudRate = BaudRate
      m_Parity = Parity
      m_DataBits = DataBits
      m_StopBits = StopBits
      m_FlowControl = FlowControl
      State = "Started"
      RaiseStatusEvent("COM Connection started on Port " & m_PortName)
    Catch ex As Exception
      State = "Stopped"
      ' The message names the requested port, not the stored one.
      RaiseStatusEvent("COM Connection failed to start on Port " & PortName)
    End Try
  End Sub

  Public Sub RestartConnection()
    StartConnection(m_PortName, m_BaudRate, m_Parity, m_DataBits, m_StopBits, m_FlowControl)
  End Sub

  Private Sub PortDisposed(ByVal sender As Object, ByVal e As EventArgs)

  End Sub

  Private Sub ErrorReceived(ByVal sender As Object, ByVal e As System.IO.Ports.SerialErrorReceivedEventArgs)

  End Sub

  Private Sub PinChangedReceived(ByVal sender As Object, ByVal e As System.IO.Ports.SerialPinChangedEventArgs)

  End Sub

  ''' <summary>
  ''' Runs on the port's event thread or on the Mono polling thread, and reaches the UI only through
  ''' RaiseNewMessageEvent.
  ''' </summary>
  Private Sub DataReceived(ByVal sender As Object, ByVal e As System.IO.Ports.SerialDataReceivedEventArgs)
    If Not serialPort Is Nothing Then
      If serialPort.IsOpen Then
        Try

          ' Reads everything buffered at this moment; with 5 bytes waiting, b is dimensioned 0 to
          ' 4 and one 5-byte message is raised. With 0 waiting, an empty array is raised. Read
          ' errors are swallowed and that data is lost.
          Dim numBytesToRead As Integer = serialPort.BytesToRead
          Dim b(numBytesToRead - 1) As Byte

          serialPort.Read(b, 0, numBytesToRead)
          RaiseNewMessageEvent(b)
        Catch ex As Exception

        End Try
      End If
    End If
  End Sub

  End Class
