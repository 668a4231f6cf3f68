Option Strict On
Option Explicit On 

Imports System.Windows.Forms


''' <summary>
''' Four state forms, one visible at a time. Each Show method hides the other three.
''' </summary>
Public Class BMSWizard

    Event CancelSelected()

    ''' <summary>
    ''' Each form is created once with the wizard and only hidden, never closed, so entered values
    ''' stay between steps.
    ''' </summary>
    Public WithEvents frmStateIntro As New frmIntro
    Public WithEvents frmStateReady As New frmReady
    Public WithEvents frmStateLogin As New frmLogin
    Public WithEvents frmStateConnect As New frmConnect

    Friend Function ShowIntro() As Boolean

        'Hide all other state forms:
        frmStateReady.Hide()
        frmStateLogin.Hide()
        frmStateConnect.Hide()

        'Display form 1:
        frmStateIntro.Show()
        frmStateIntro.BringToFront()
        frmStateIntro.Focus()

    End Function

    ''' <summary>
    ''' Shows its form before hiding the rest. Only ShowIntro also brings its form to front and
    ''' focuses it.
    ''' </summary>
    Friend Function ShowReady() As Boolean

        'Hide all other state forms
        frmStateIntro.Hide()

        'Display form 2:
        frmStateReady.Show()

        'Hide all other state forms
        frmStateLogin.Hide()
        frmStateConnect.Hide()

    End Function

    Friend Function ShowLogin() As Boolean

        'Hide all other state forms
        frmStateIntro.Hide()
        frmStateReady.Hide()

        'Display form 3:
        frmStateLogin.Show()

        'Hide all other state forms
        frmStateConnect.Hide()

    End Function

    Friend Function ShowConnect() As Boolean

        'Hide all other state forms
        frmStateIntro.Hide()
        frmStateReady.Hide()
        frmStateLogin.Hide()

        'Display form 4:
        frmStateConnect.Show()

    End Function

    ''' <summary>
    ''' The frame every page shares, and its controls.
    ''' </summary>
    Friend Shared Sub SetUpPage(ByVal Page As Form, ByVal ParamArray PageControls() As Control)
        Page.Text = "PriveTro"
        Page.ClientSize = New System.Drawing.Size(400, 200)
        Page.FormBorderStyle = FormBorderStyle.FixedDialog
        Page.StartPosition = FormStartPosition.CenterScreen
        Page.Controls.AddRange(PageControls)
    End Sub

    ''' <summary>
    ''' Cancel on any page: every page is hidden and CancelSelected raised.
    ''' </summary>
    Friend Sub Cancel()
        frmStateIntro.Hide()
        frmStateReady.Hide()
        frmStateLogin.Hide()
        frmStateConnect.Hide()
        RaiseEvent CancelSelected()
    End Sub


End Class
