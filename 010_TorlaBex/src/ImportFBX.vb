''' <summary>
''' Waits out an external converter: each Timer1 tick scans every running process for a name
''' containing "Fbx2X". Once none is found, the timer stops and, after a half-second pause,
''' DialogResult becomes OK, which closes the modal dialog. After Cancel, the next tick kills each
''' match, ignoring failed kills, stops the timer and sets Abort.
''' </summary>
Public Class ImportFBX

    Dim abortimport As Boolean = False
    Dim procfound As Boolean = False

    Private Sub btnCancel_Click(sender As Object, e As EventArgs) Handles btnCancel.Click
        abortimport = True
        btnCancel.Enabled = False
    End Sub

    Private Sub ImportFBX_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        procfound = False

        Timer1.Start()

    End Sub

    Private Sub Timer1_Tick(sender As Object, e As EventArgs) Handles Timer1.Tick
        Dim plist As Process()
        procfound = False
        plist = Process.GetProcesses()

        For Each pr As Process In plist
            If pr.ProcessName.Contains("Fbx2X") Then
                procfound = True

                If abortimport Then
                    Try
                        pr.Kill()
                    Catch ex As Exception

                    End Try
                    Timer1.Stop()
                    Me.DialogResult = Windows.Forms.DialogResult.Abort
                End If
            End If

        Next

        If procfound = False Then
            Timer1.Stop()
            Threading.Thread.Sleep(500)
            Me.DialogResult = Windows.Forms.DialogResult.OK
        End If
    End Sub
End Class
