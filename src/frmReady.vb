''' <summary>
''' Last wizard page: the account is accepted and the first synchronization runs.
''' </summary>
Public Class frmReady
    Inherits System.Windows.Forms.Form

    Friend WithEvents lblReady As New Label
    Friend WithEvents btnFinish As New Button

    Public Sub New()
        lblReady.SetBounds(12, 20, 376, 120)
        lblReady.Text = My.Resources.Language.TheSyncITMonitorWillNowAppear
        btnFinish.SetBounds(313, 160, 75, 25)
        btnFinish.Text = "Finish"
        BMSWizard.SetUpPage(Me, lblReady, btnFinish)
    End Sub

    Private Sub btnFinish_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnFinish.Click
        Hide()
    End Sub
End Class
