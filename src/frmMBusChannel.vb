' Modal dialog that lets the user pick one channel from Gateway.channels, which getChannelsSymbol
' fills, and stores the choice in Gateway.Channel.
Imports VIBlend.WinForms.Controls

Public Class frmMBusChannel

    Friend Sub SelectChannel()
        Me.lblMBusDrivers.Text = "You have more that one M-Bus Driver in the current PG5 project."
        Me.cmbChannel.Items.Clear()
        ' The binding shows each channel's computed Name and uses its Number as the value. The
        ' first channel is preselected so that OK has an item to take whenever the list is not
        ' empty.
        Me.cmbChannel.DataSource = Gateway.channels
        Me.cmbChannel.ValueMember = "Number"
        Me.cmbChannel.DisplayMember = "Name"
        If (Me.cmbChannel.Items.Count > 0) Then Me.cmbChannel.SelectedIndex = 0
        Me.ShowDialog()
    End Sub

    Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OK_Button.Click
        Try
            Me.DialogResult = Windows.Forms.DialogResult.OK
            Dim Chname As String = Me.cmbChannel.SelectedItem.Name
            ' An error here, such as no selected item, is logged, and the Finally still closes the
            ' form. DialogResult is already OK at this point.
            Gateway.Channel = Me.cmbChannel.SelectedItem
            If Gateway.Channel.Number < 0 Then
                MsgBox("Channel selection aborted !", MsgBoxStyle.Exclamation)
            End If
        Catch ex As Exception
            LogFileModule.newLogEvent(LogTypes.EROR, "Channel selection error " & ex.Message)
        Finally
            Me.Close()
        End Try
    End Sub

    Private Sub MBusChannel_KeyDown(sender As System.Object, e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        If e.KeyCode = Keys.Escape Then
            ' Escape keeps the highlighted channel, if there is one. When nothing is selected,
            ' Gateway.Channel stays unchanged.
            If Me.cmbChannel.SelectedIndex >= 0 Then
                Gateway.Channel = Me.cmbChannel.SelectedItem
            End If
            Me.Close()
        End If
    End Sub

End Class
