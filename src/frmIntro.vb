''' <summary>
''' First page of the login wizard.
''' </summary>
Public Class frmIntro
    Inherits System.Windows.Forms.Form

    Friend WithEvents lblWelcome As New Label
    Friend WithEvents btnNext As New Button
    Friend WithEvents btnCancel As New Button

    Public Sub New()
        lblWelcome.SetBounds(12, 12, 376, 130)
        lblWelcome.Text = My.Resources.Language.WelcomeToPriveTroYourBrowser
        btnNext.SetBounds(232, 160, 75, 25)
        btnNext.Text = "Next >"
        btnCancel.SetBounds(313, 160, 75, 25)
        btnCancel.Text = "Cancel"
        BMSWizard.SetUpPage(Me, lblWelcome, btnNext, btnCancel)
    End Sub

    Private Sub btnNext_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnNext.Click
        ' Next only asks the Wizard for the login page. It is frmLogin's Next that stores the
        ' credentials and sets State.LOGIN.
        Wizard.ShowLogin()
    End Sub

    Private Sub btnCancel_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnCancel.Click
        ' Cancel is the same Wizard.Cancel call as on the connect and login pages, so leaving the
        ' wizard behaves alike from each of them.
        Wizard.Cancel()
    End Sub
End Class
