''' <summary>
''' A details window that its close button dismisses; loading it does nothing extra.
''' </summary>
Public Class frmShowValueDetails

    Private Sub btnClose_Click(sender As Object, e As EventArgs) Handles btnClose.Click
        Me.Close()
    End Sub

    Private Sub frmShowValueDetails_Load(sender As Object, e As EventArgs) Handles Me.Load

    End Sub
End Class
