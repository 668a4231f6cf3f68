''' <summary>
''' A small window in the corner of the screen that shows a notice for its display time.
''' </summary>
Public Class frmNotice
    Inherits System.Windows.Forms.Form

    Friend WithEvents txtbTitle As New TextBox
    Friend WithEvents txtbNotice As New TextBox
    Friend WithEvents lnkMoreInfo As New LinkLabel
    Friend WithEvents tmrDisplay As New Timer

    Public Sub New()
        Text = My.Resources.Language.PriveTroNotice
        FormBorderStyle = FormBorderStyle.FixedToolWindow
        ShowInTaskbar = False
        TopMost = True
        StartPosition = FormStartPosition.Manual
        ClientSize = New Size(300, 130)
        ' Placed from the size set just above, so the window's bottom-right corner meets the
        ' corner of the primary screen's working area.
        Location = New Point(Screen.PrimaryScreen.WorkingArea.Right - Width, Screen.PrimaryScreen.WorkingArea.Bottom - Height)
        txtbTitle.SetBounds(8, 8, 284, 20)
        txtbTitle.ReadOnly = True
        txtbTitle.BorderStyle = BorderStyle.None
        txtbTitle.Font = New Font(Font, FontStyle.Bold)
        txtbTitle.Text = My.Resources.Language.PriveTroNotice
        txtbNotice.SetBounds(8, 32, 284, 70)
        txtbNotice.ReadOnly = True
        txtbNotice.Multiline = True
        txtbNotice.BorderStyle = BorderStyle.None
        lnkMoreInfo.SetBounds(8, 106, 284, 18)
        lnkMoreInfo.Text = "More info..."
        Controls.AddRange(New Control() {txtbTitle, txtbNotice, lnkMoreInfo})
    End Sub

    Private Sub frmNotice_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        gblnNoticeShowing = True
        ' The first Tick stops the timer and closes the window, so the display time is
        ' tmrDisplay's Interval, which this class never sets.
        tmrDisplay.Start()
    End Sub

    Private Sub tmrDisplay_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles tmrDisplay.Tick
        tmrDisplay.Stop()
        Close()
    End Sub

    Private Sub lnkMoreInfo_LinkClicked(ByVal sender As Object, ByVal e As LinkLabelLinkClickedEventArgs) Handles lnkMoreInfo.LinkClicked
        ' This class never sets Tag, so the target is whatever the creator stored there; CStr
        ' turns a missing Tag into "".
        OpenDocument(CStr(lnkMoreInfo.Tag))
    End Sub

    Private Sub frmNotice_FormClosed(ByVal sender As Object, ByVal e As FormClosedEventArgs) Handles MyBase.FormClosed
        ' Cleared on FormClosed rather than in the Tick handler, so the flag also drops when the
        ' user closes the window early.
        gblnNoticeShowing = False
    End Sub
End Class
