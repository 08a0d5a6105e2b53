Imports System.Diagnostics
Imports System.Reflection
Imports System.Threading

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' A fresh instrument stand-in (stubs/Disto3DInstrument) on a pseudo-terminal that socat makes; its log lines
''' ("> message  < reply  [state]") are collected.
''' </summary>
Public Class Instrument
    Implements IDisposable

    Private Shared s_Count As Integer
    Public ReadOnly Port As String
    Private ReadOnly m_Socat As Process
    Private ReadOnly m_Log As New List(Of String)

    Public Sub New()
        s_Count += 1
        Port = "/tmp/disto3d-test-" & Process.GetCurrentProcess().Id & "-" & s_Count
        Dim exe As String = IO.Path.Combine(IO.Path.GetDirectoryName(GetType(Instrument).Assembly.Location), "Disto3DInstrument.exe")
        Dim info As New ProcessStartInfo("socat", "pty,raw,echo=0,link=" & Port & " ""EXEC:mono " & exe & """")
        info.UseShellExecute = False
        info.RedirectStandardError = True
        m_Socat = Process.Start(info)
        AddHandler m_Socat.ErrorDataReceived, Sub(s, e)
                                                  If e.Data IsNot Nothing Then SyncLock m_Log : m_Log.Add(e.Data) : End SyncLock
                                              End Sub
        m_Socat.BeginErrorReadLine()
        Assert.True(Ui.Wait(Function() IO.File.Exists(Port)), "socat made no pseudo-terminal")
    End Sub

    Public Function Log() As String()
        SyncLock m_Log
            Return m_Log.ToArray()
        End SyncLock
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        If Not m_Socat.HasExited Then m_Socat.Kill()
        m_Socat.WaitForExit(2000)
    End Sub

End Class

''' <summary>
''' One main window for the tests of a class: Mono's Windows Forms is not steady when many windows full of text
''' boxes are made and closed in one process, so the tests share it.
''' </summary>
Public Class Window
    Implements IDisposable

    Public ReadOnly F As Main = Ui.Open()

    Public Sub Dispose() Implements IDisposable.Dispose
        Ui.Close(F)
    End Sub

End Class

Friend Module Ui

    ''' <summary>Shows a new main window (Main_Load runs), lets its poll reach the window, calibration off.</summary>
    Function Open() As Main
        Dim f As New Main()
        f.Show()
        Assert.True(Wait(Function() f.lblPan.Text <> "value"), "the poll never reached the window")
        CalibrationOff(f)
        Return f
    End Function

    ''' <summary>Unticks Use Calibration, as a click does.</summary>
    Sub CalibrationOff(ByVal f As Main)
        f.cbxUseOrigin.Checked = False
        Run(f, "cbxUseOrigin_Click", f.cbxUseOrigin, EventArgs.Empty)
    End Sub

    ''' <summary>Connects the window to the instrument, calibration off.</summary>
    Sub Connect(ByVal f As Main, ByVal instrument As Instrument)
        CalibrationOff(f)
        f.cmbPorts.Text = instrument.Port
        f.btnConnect.PerformClick()
    End Sub

    ''' <summary>Disconnects, when connected.</summary>
    Sub Disconnect(ByVal f As Main)
        If f.btnConnect.Text = "Disconnect" Then f.btnConnect.PerformClick()
    End Sub

    Sub Close(ByVal f As Main)
        Disconnect(f)
        f.Close()
        Application.DoEvents()
    End Sub

    ''' <summary>Pumps the window's messages until the condition holds, at most 5 s.</summary>
    Function Wait(ByVal condition As Func(Of Boolean), Optional ByVal milliseconds As Integer = 5000) As Boolean
        Dim clock As Stopwatch = Stopwatch.StartNew()
        While Not condition()
            If clock.ElapsedMilliseconds > milliseconds Then Return False
            Application.DoEvents()
            Thread.Sleep(20)
        End While
        Return True
    End Function

    Function Device(ByVal f As Main) As Disto3D
        Return CType(GetType(Main).GetField("m_DistoDevice", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(f), Disto3D)
    End Function

    ''' <summary>Calls one of the window's private methods (handlers of mouse events, LoadXML, SaveXML).</summary>
    Sub Run(ByVal f As Main, ByVal name As String, ByVal ParamArray args() As Object)
        GetType(Main).GetMethod(name, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(f, args)
    End Sub

    ''' <summary>Answers the next message box with the button of that caption.</summary>
    Sub Answer(ByVal caption As String)
        Dim timer As New Windows.Forms.Timer With {.Interval = 100}
        Dim ticks As Integer = 0
        AddHandler timer.Tick, Sub()
                                   ticks += 1
                                   If ticks > 30 Then timer.Stop()
                                   For Each form As Form In Application.OpenForms
                                       For Each b As Button In form.Controls.OfType(Of Button)()
                                           If Not TypeOf form Is Main AndAlso b.Text = caption Then
                                               timer.Stop()
                                               b.PerformClick()
                                               Return
                                           End If
                                       Next
                                   Next
                               End Sub
        timer.Start()
    End Sub

    ''' <summary>Measures and waits until the window shows the point.</summary>
    Sub Measure(ByVal f As Main, ByVal x As String, ByVal y As String, ByVal z As String)
        f.btnXYZ.PerformClick()
        Assert.True(Wait(Function() f.tx.Text = x AndAlso f.ty.Text = y AndAlso f.tz.Text = z),
                    "measured " & f.tx.Text & " ; " & f.ty.Text & " ; " & f.tz.Text)
    End Sub

End Module
