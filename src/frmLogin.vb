''' <summary>
''' Login page of the wizard: stores the account's e-mail and password hash and starts LOGIN.
''' </summary>
Public Class frmLogin
    Inherits System.Windows.Forms.Form

    Friend WithEvents lblEmail As New Label
    Friend WithEvents txtbEmail As New TextBox
    Friend WithEvents lblPassword As New Label
    Friend WithEvents txtbPassword As New TextBox
    Friend WithEvents lblMessage As New Label
    Friend WithEvents btnBack As New Button
    Friend WithEvents btnNext As New Button
    Friend WithEvents btnCancel As New Button

    Public Sub New()
        lblEmail.SetBounds(12, 20, 100, 20)
        lblEmail.Text = "E-mail:"
        txtbEmail.SetBounds(120, 18, 268, 20)
        lblPassword.SetBounds(12, 52, 100, 20)
        lblPassword.Text = "Password:"
        txtbPassword.SetBounds(120, 50, 268, 20)
        txtbPassword.PasswordChar = "*"c
        lblMessage.SetBounds(12, 85, 376, 60)
        lblMessage.ForeColor = Color.Red
        btnBack.SetBounds(151, 160, 75, 25)
        btnBack.Text = "< Back"
        btnNext.SetBounds(232, 160, 75, 25)
        btnNext.Text = "Next >"
        btnCancel.SetBounds(313, 160, 75, 25)
        btnCancel.Text = "Cancel"
        AcceptButton = btnNext
        BMSWizard.SetUpPage(Me, lblEmail, txtbEmail, lblPassword, txtbPassword, lblMessage, btnBack, btnNext, btnCancel)
    End Sub

    Private Sub btnNext_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnNext.Click
        lblMessage.Text = ""
        If txtbEmail.Text.Trim() = "" Then
            BadEmail()
            Exit Sub
        End If
        SetRegistryKey("LastEmail", txtbEmail.Text.Trim())
        SetRegistryKey("LastMD5", GenerateHash(txtbPassword.Text))
        gintConnectProgress = 0
        Wizard.ShowConnect()
        gintState = State.LOGIN
        ConfigTimers()
    End Sub

    Private Sub btnBack_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnBack.Click
        Wizard.ShowIntro()
    End Sub

    Private Sub btnCancel_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnCancel.Click
        Wizard.Cancel()
    End Sub

    ''' <summary>
    ''' The server does not know the e-mail (*N): back to this page with the message.
    ''' </summary>
    Friend Sub BadEmail()
        lblMessage.Text = My.Resources.Language.InvalidEmail
        Wizard.ShowLogin()
    End Sub

    ''' <summary>
    ''' The server refused the password (*P): back to this page with the message.
    ''' </summary>
    Friend Sub BadPassword()
        lblMessage.Text = My.Resources.Language.InvalidPassword
        txtbPassword.Text = ""
        Wizard.ShowLogin()
    End Sub
End Class
