' A form that lists the session IP addresses as buttons sorted by text. Clicking one makes it the
' connected address, retitles the toolbox, downloads its info and highlights that button. The form
' and the toolbox are kept side by side with a 2-pixel gap.
Imports System.Net.Sockets
Imports System.Runtime.InteropServices

Public Class RemoteList

    Private Sub ScanNetworkToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ScanNetworkToolStripMenuItem.Click
        InitSessionMember()
    End Sub

    Private Sub RemoteList_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        InitSessionMember()
    End Sub

    Public Sub InitSessionMember()
        'Create session member selection list and scan network
        While Me.Controls.Count > 1
            For Each ctrl As Control In Me.Controls
                If TypeOf ctrl Is Button Then
                    RemoveHandler ctrl.Click, AddressOf buttonclick
                    Me.Controls.Remove(ctrl)
                    ctrl.Dispose()
                End If
            Next
        End While
        Dim buttoncount As Object = 0
        Dim sortedCollection As SortedList = New SortedList()
        For Each ip As String In TorlaBex.SessionCollection
            sortedCollection.Add(ip, ip)
        Next

        Dim de As System.Collections.IDictionaryEnumerator = sortedCollection.GetEnumerator()
        While de.MoveNext() = True

            Dim dictentry As DictionaryEntry = CType(de.Current, DictionaryEntry)
            Dim newbutton = New Button
            newbutton.Text = dictentry.Value.ToString
            newbutton.Size = New Size(115, 23)
            ' Each button sits 29 pixels below the one before it: the third (count 2) is at y =
            ' 85.
            newbutton.Location = New Point(12, 27 + buttoncount * 29)
            newbutton.ForeColor = Color.FromKnownColor(KnownColor.ControlText)
            AddHandler newbutton.Click, AddressOf buttonclick
            Me.Controls.Add(newbutton)
            buttoncount += 1
        End While
    End Sub
    Private Sub buttonclick(ByVal sender As Object, ByVal e As System.EventArgs)
        ' Clicking the already connected address does nothing.
        If Not TorlaBex.connectedIPID = sender.text Then
            TorlaBex.connectedIPID = sender.text
            If TorlaBex.isWarp3D Then
                toolbox.Text = TorlaBex.AppCount & " | ELDALIA Warp 3D - Toolbox - " & TorlaBex.connectedIPID
            Else
                toolbox.Text = TorlaBex.AppCount & " | ELDALIA Warp 2D - Toolbox - " & TorlaBex.connectedIPID
            End If
            TorlaBex.DownloadInfoToClient(TorlaBex.connectedIPID)
            ' Every control is reset before the clicked button is highlighted, so only one button
            ' appears selected.
            For Each item As Control In Me.Controls
                item.BackColor = Color.FromKnownColor(KnownColor.Control)
            Next
            CType(sender, Button).BackColor = Color.FromArgb(0, 125, 195)
        End If
    End Sub

    Private Sub RemoteList_LocationChanged(sender As Object, e As EventArgs) Handles Me.LocationChanged
        ' Focus returns whether focus was taken. The toolbox is moved to the left of this form
        ' only then.
        If MenuStrip1.Focus Then
            toolbox.Location = New Point(Me.Location.X - 2 - toolbox.Width, Me.Location.Y)
        End If
    End Sub

    Private Sub RemoteList_MouseEnter(sender As Object, e As EventArgs) Handles Me.MouseEnter
        MenuStrip1.Focus()
    End Sub

    Private Sub RemoteList_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        Select Case e.KeyCode
            Case Keys.H
                Hide()
                toolbox.Hide()
        End Select
    End Sub

    Private Sub RemoteList_Shown(sender As Object, e As EventArgs) Handles Me.Shown
        ' This form is placed to the right of the toolbox, matching the gap used when it moves.
        Me.Location = New Point(toolbox.Location.X + toolbox.Width + 2, toolbox.Location.Y)
    End Sub


    Public Sub ResetButtonColors()
        For Each item As Control In Me.Controls
            item.BackColor = Color.FromKnownColor(KnownColor.Control)
        Next
    End Sub
End Class
