''' <summary>
''' Edits one scanner's serial-port, connection-type and PG5 gateway settings. newCOMSettings loads
''' the current values into the controls, clamping the numeric ones first, and copies the controls
''' back after the modal dialog closes. The radio-button handler keeps the gateway group usable only
''' while the PCD gateway connection is chosen.
''' </summary>
Public Class frmCOMPort
    ''' <summary>
    ''' Shows the dialog modally and writes the port, connection and gateway settings back to
    ''' Scanner (and the chosen channel to Gateway.Channel) only on OK; the caller reads
    ''' DialogResult.
    ''' </summary>
    Friend Sub newCOMSettings(ByRef Scanner As MBus_Scanner)
        ' Clamped to 1..255, so a port number of 0 shows as 1 and is saved as 1 on OK.
        nudCOM.Value = Math.Max(1, Math.Min(255, Scanner.Port.COM))
        Dim iBaud As Integer = cmbBaudrate.Items.IndexOf(CStr(Scanner.Port.Baudrate))
        ' A rate not in the list shows 2400.
        cmbBaudrate.SelectedIndex = If(iBaud < 0, 3, iBaud)
        ckbDLMS.Checked = Scanner.Port.bDLMS
        ' Profiles 0..4; frmScanner.setCOMPort resets any other value to 0.
        If Scanner.Port.Timeout < 0 Or Scanner.Port.Timeout > 4 Then cmbTimeout.SelectedIndex = 0 Else cmbTimeout.SelectedIndex = Scanner.Port.Timeout
        nudRepetition.Value = Math.Max(0, Math.Min(3, Scanner.Port.Repetition))
        ckbRTS.Checked = (Scanner.Port.RTS <> 0)
        ckbDTR.Checked = (Scanner.Port.DTR <> 0)

        rbtPG5.Checked = (Scanner.ConnectionType = ConnectionType.PG5)
        ' Any connection type other than PG5 checks COM, so OK then saves ConnectionType.COM.
        rbtCOM.Checked = Not rbtPG5.Checked
        gpbGateway.Enabled = rbtPG5.Checked
        nudPG5Timeout.Value = Math.Max(0, Math.Min(30000, Scanner.PG5.Timeout))
        nudPG5Repetition.Value = Math.Max(0, Math.Min(10, Scanner.PG5.Repetition))
        ckbKeepAlive.Checked = (Scanner.PG5.KeepAlive <> 0)
        For Each ch As MBus_Channel In Gateway.channels
            cmbChannel.Items.Add(ch)
            ' With no matching Number, nothing is selected and OK leaves Gateway.Channel
            ' unchanged.
            If ch.Number = Gateway.Channel.Number Then cmbChannel.SelectedItem = ch
        Next
        cmbChannel.DisplayMember = "Name"

        Me.ShowDialog()
        If Me.DialogResult = Windows.Forms.DialogResult.OK Then
            Scanner.Port.COM = CInt(nudCOM.Value)
            Scanner.Port.Name = "COM" & Scanner.Port.COM
            Scanner.Port.Baudrate = CInt(cmbBaudrate.Text)
            Scanner.Port.bDLMS = ckbDLMS.Checked
            ' Stores the selected profile index 0..4, not a time.
            Scanner.Port.Timeout = cmbTimeout.SelectedIndex
            Scanner.Port.Repetition = CInt(nudRepetition.Value)
            Scanner.Port.RTS = If(ckbRTS.Checked, 1, 0)
            Scanner.Port.DTR = If(ckbDTR.Checked, 1, 0)
            Scanner.ConnectionType = If(rbtPG5.Checked, ConnectionType.PG5, ConnectionType.COM)
            Scanner.PG5.Timeout = CInt(nudPG5Timeout.Value)
            Scanner.PG5.Repetition = CInt(nudPG5Repetition.Value)
            Scanner.PG5.KeepAlive = If(ckbKeepAlive.Checked, 1, 0)
            If cmbChannel.SelectedIndex >= 0 Then Gateway.Channel = cmbChannel.SelectedItem
        End If
    End Sub

    Private Sub rbtPG5_CheckedChanged(sender As Object, e As EventArgs) Handles rbtPG5.CheckedChanged
        ' The handler runs only on a change, so the group's initial state is set when the dialog
        ' is loaded.
        gpbGateway.Enabled = rbtPG5.Checked
    End Sub

End Class
