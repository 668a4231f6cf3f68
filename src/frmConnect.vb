''' <summary>
''' Wizard page shown while the login is checked with the server.
''' </summary>
Public Class frmConnect
    Inherits System.Windows.Forms.Form

    Friend WithEvents lblStatus As New Label
    Friend WithEvents pbConnect As New ProgressBar
    Friend WithEvents btnCancel As New Button

    Public Sub New()
        lblStatus.SetBounds(12, 20, 376, 60)
        lblStatus.Text = My.Resources.Language.Connecting
        pbConnect.SetBounds(12, 90, 376, 20)
        btnCancel.SetBounds(313, 160, 75, 25)
        btnCancel.Text = "Cancel"
        BMSWizard.SetUpPage(Me, lblStatus, pbConnect, btnCancel)
    End Sub

    ''' <summary>
    ''' Called from modMain's timer thread through PopupControl.Invoke, so it runs on the UI thread
    ''' and shows whatever gstrStatus holds at that moment.
    ''' </summary>
    Friend Sub UpdateConnectStatus()
        lblStatus.Text = gstrStatus
    End Sub

    Friend Sub UpdateConnectProgress()
        ' Clamps to the bar's default range of 0 to 100, since a Value outside Minimum..Maximum
        ' throws: 130 shows 100, and -5 shows 0.
        pbConnect.Value = Math.Max(0, Math.Min(100, gintConnectProgress))
    End Sub

    Private Sub btnCancel_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnCancel.Click
        Wizard.Cancel()
    End Sub
End Class
