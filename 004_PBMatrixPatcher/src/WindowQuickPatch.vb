''' <summary>
''' Asks for the address quick patch mode starts from. OK writes the values to Main's QP_* fields,
''' which each click in quick patch mode then assigns and advances.
''' </summary>
Public Class WindowQuickPatch

    Private Sub WindowQuickPatch_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        numAddress.Value = Main.QP_DMXAddress
        numSubnet.Value = Main.QP_DMXSubnet
        numUniverse.Value = Main.QP_DMXUniverse
        txtFixtureIP.Text = Main.QP_DMXIP
        txtAdapter.Items.AddRange(Main.NetworkAdapterList)
        txtAdapter.Text = Main.QP_DMXNetAdapter
    End Sub

    Private Sub btnOK_Click(sender As Object, e As EventArgs) Handles btnOK.Click
        Main.QP_DMXAddress = CInt(numAddress.Value)
        Main.QP_DMXSubnet = CInt(numSubnet.Value)
        Main.QP_DMXUniverse = CInt(numUniverse.Value)
        Main.QP_DMXIP = txtFixtureIP.Text
        Main.QP_DMXNetAdapter = txtAdapter.Text
        Me.DialogResult = Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Sub btnCancel_Click(sender As Object, e As EventArgs) Handles btnCancel.Click
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

End Class
