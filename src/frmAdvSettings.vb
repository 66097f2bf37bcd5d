''' <summary>
''' Edits three integer on/off settings of a scanner object through a modal dialog. newAdvSettings
''' copies each scanner value into a field and sets the matching checkbox from it, then blocks in
''' ShowDialog. While the dialog is open, each checkbox's CheckedChanged handler rewrites its field
''' as 1 or 0. The fields are written back to the scanner only when the dialog returns OK, so Cancel
''' leaves the scanner unchanged.
''' </summary>
Public Class frmAdvSettings
    ''' <summary>
    ''' These fields hold the pending values between opening the dialog and pressing OK.
    ''' </summary>
    Private iOPTVIFC7, iUseDLMSRequests, iSendStartFCB, iSendCF53 As Integer
    Friend Sub newAdvSettings(ByRef myScanner As MBus_Scanner)
        iOPTVIFC7 = myScanner.OPTVIFC7Interpretation
        ' Only the value 1 shows as checked; any other value shows as unchecked.
        If iOPTVIFC7 = 1 Then
            ckbOPTVIF7CInterpretation.Checked = True
        Else
            ckbOPTVIF7CInterpretation.Checked = False
        End If

        iUseDLMSRequests = myScanner.DLMSRequests
        If iUseDLMSRequests = 1 Then
            ckbDLMSRequests.Checked = True
        Else
            ckbDLMSRequests.Checked = False
        End If

        iSendCF53 = myScanner.SendCFieldStartValue53
        If iSendCF53 = 1 Then
            ckbSendCF53.Checked = True
        Else
            ckbSendCF53.Checked = False
        End If

        ' ShowDialog returns only after the OK or Cancel handler closes the form, so the check
        ' below sees the result set there.
        Me.ShowDialog()
        If Me.DialogResult = Windows.Forms.DialogResult.OK Then
            ' Write-back happens only here, so a cancelled dialog discards every edit.
            myScanner.OPTVIFC7Interpretation = iOPTVIFC7
            myScanner.DLMSRequests = iUseDLMSRequests
            myScanner.SendCFieldStartValue53 = iSendCF53
        End If
    End Sub

    Private Sub ckbOPTVIF7CInterpretation_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles ckbOPTVIF7CInterpretation.CheckedChanged
        ' Also runs when newAdvSettings assigns Checked and the value actually changes, which
        ' keeps the field and the box in step.
        If ckbOPTVIF7CInterpretation.Checked Then
            iOPTVIFC7 = 1
        Else
            iOPTVIFC7 = 0
        End If
    End Sub
    Private Sub ckbDLMSRequests_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles ckbDLMSRequests.CheckedChanged
        If ckbDLMSRequests.Checked Then
            iUseDLMSRequests = 1
        Else
            iUseDLMSRequests = 0
        End If

    End Sub
    Private Sub ckbSendCF53_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles ckbSendCF53.CheckedChanged
        If ckbSendCF53.Checked Then
            iSendCF53 = 1
        Else
            iSendCF53 = 0
        End If
    End Sub
    Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OK_Button.Click
        Try
            ' newAdvSettings tests this result after ShowDialog returns.
            Me.DialogResult = Windows.Forms.DialogResult.OK
            Me.Close()
        Catch ex As Exception

        End Try
    End Sub
    Private Sub Cancel_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cancel_Button.Click
        Try
            Me.DialogResult = Windows.Forms.DialogResult.Cancel
            Me.Close()
        Catch ex As Exception

        End Try
    End Sub

    Private Sub frmAdvSettings_Load(sender As System.Object, e As System.EventArgs) Handles Me.Load

    End Sub
End Class
