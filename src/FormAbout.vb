''' <summary>
''' About window: the program's title, as FormMain holds it, and its version.
''' </summary>
Public Class FormAbout

    Private Sub FormAbout_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

        lblTitle.Text = My.Forms.FormMain.AppName
        Me.Text = "About " & lblTitle.Text
        lblVersion.Text = "Version " & My.Application.Info.Version.ToString

    End Sub

    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click

        Me.Close()

    End Sub

End Class
