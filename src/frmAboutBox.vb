''' <summary>
''' Fills the about dialog's caption and labels from the application's assembly information when it
''' loads, and closes it on OK.
''' </summary>
Public NotInheritable Class frmAboutBox

    Private Sub frmAboutBox_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Me.Text = "About " & My.Application.Info.Title
        Me.lblProductName.Text = My.Application.Info.ProductName
        ' Revision is left out and Build is padded to three digits, e.g. version 2.1.7 shows
        ' "Version 2.1.007".
        Me.lblVersion.Text = "Version " & String.Format("{0}.{1}.{2:000}", My.Application.Info.Version.Major, My.Application.Info.Version.Minor, My.Application.Info.Version.Build)
        Me.lblCompanyName.Text = My.Application.Info.CompanyName
    End Sub

    Private Sub OKButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OKButton.Click
        Me.Close()
    End Sub

End Class
