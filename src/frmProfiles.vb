''' <summary>
''' Lists the browser's profiles and lets the user pick the one to synchronize.
''' </summary>
Public Class frmProfiles
    Inherits System.Windows.Forms.Form

    Friend WithEvents lvProfiles As New ListView
    Friend WithEvents btnOK As New Button

    Public Sub New()
        Text = "PriveTro"
        ClientSize = New Size(320, 220)
        FormBorderStyle = FormBorderStyle.FixedDialog
        StartPosition = FormStartPosition.CenterScreen
        lvProfiles.SetBounds(10, 10, 300, 165)
        lvProfiles.View = View.List
        lvProfiles.MultiSelect = False
        lvProfiles.HideSelection = False
        btnOK.SetBounds(235, 185, 75, 25)
        btnOK.Text = "OK"
        btnOK.DialogResult = DialogResult.OK
        AcceptButton = btnOK
        Controls.Add(lvProfiles)
        Controls.Add(btnOK)
    End Sub

    ''' <summary>
    ''' Shows the list modally and returns the chosen profile, or "" when none was chosen.
    ''' </summary>
    Public Function GetSelection() As String
        If lvProfiles.Items.Count > 0 Then lvProfiles.Items(0).Selected = True
        ShowDialog()
        If lvProfiles.SelectedItems.Count = 0 Then Return ""
        Return lvProfiles.SelectedItems(0).Text
    End Function

    Private Sub lvProfiles_DoubleClick(ByVal sender As Object, ByVal e As EventArgs) Handles lvProfiles.DoubleClick
        DialogResult = DialogResult.OK
    End Sub
End Class
