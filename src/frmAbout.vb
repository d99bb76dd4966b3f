Public Class frmAbout
    Private Sub frmAbout_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        lblVersion.Text = String.Format(lblVersion.Text, My.Application.Info.Version.Major, My.Application.Info.Version.Minor, My.Application.Info.Version.Revision)
        lblCopyright.Text = My.Application.Info.Copyright

    End Sub
    Private Sub lblLicenceLink_LinkClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles lblLicenceLink.LinkClicked

        ' OpenLink opens the address with the shell's default handler, normally the web
        ' browser.
        OpenLink("http://www.zendador.example/art5_licence.txt")

    End Sub

    Private Sub btnClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnClose.Click
        Me.Close()
    End Sub

    Private Sub lblLinkZendaDor_LinkClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles lblLinkZendaDor.LinkClicked
        OpenLink("http://www.zendador.example")
    End Sub
End Class
