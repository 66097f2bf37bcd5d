' Handles the device tab's background colour change without taking any action.
Partial Class frmScanner
    Inherits System.Windows.Forms.Form

    Private Sub tabDevice_BackColorChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles tabDevice.BackColorChanged

    End Sub
End Class
