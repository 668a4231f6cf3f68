Imports PriveTro.My.Resources

Public Class frmUpdate
    Public Sub New()

        ' Sets the UI culture from the stored Language setting before InitializeComponent runs, so
        ' the localized resource strings and the designer's text load in that culture.
        System.Threading.Thread.CurrentThread.CurrentUICulture = New System.Globalization.CultureInfo(CStr(GetRegistryKey("Language")))

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub
    Private Sub frmUpdate_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        ' Applies the global working-memory limits each time the form loads.
        SetWorkingMemory(glngMaxMemory, glngMinMemory)

    End Sub
    Private Sub btnDownload_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDownload.Click

        Dim lstrURL As String
        Dim lstrFileName As String
        ' Each Refresh forces a repaint, because the Sleep calls block the UI thread and would
        ' otherwise hide the label changes.
        lblDownloading.Visible = True
        lblDownloading.Text = Language.Connecting
        Me.Refresh()
        System.Threading.Thread.Sleep(1000)
        ' The download URL is the stored root with its trailing slash removed, then "/" and the
        ' update path. For example, the path "updates/setup.exe" is saved as setup.exe in the
        ' startup folder.
        lstrURL = DeleteTrailing(CStr(GetRegistryValue("Software\NorvoVik\PriveTro", "Root")), "/"c)
        Dim lstrVerNumber As String = CStr(GetRegistryValue("Software\NorvoVik\PriveTro", "UpdateVersion"))
        Dim lstrPath As String = CStr(GetRegistryValue("Software\NorvoVik\PriveTro", "UpdatePath"))
        Dim larrPathParts As Array = lstrPath.Split("/"c)
        Dim larrVersion As Array = lstrVerNumber.Split("."c)
        ' If the version string has fewer than five dot-separated parts, the form closes without
        ' downloading and leaves gblnUpdateRequested unchanged.
        If larrVersion.Length < 5 Then
            Me.Close()
            Exit Sub
        End If
        Dim lsngVersion As Double = larrVersion(larrVersion.Length - 2) + larrVersion(larrVersion.Length - 1) / 10
        lstrFileName = larrPathParts(larrPathParts.Length - 1)
        Try
            Using lobjClient As New System.Net.WebClient
                ' Any existing file with the same name is deleted first, so the download replaces
                ' it.
                If System.IO.File.Exists(Application.StartupPath & "/" & lstrFileName) Then
                    System.IO.File.Delete(Application.StartupPath & "/" & lstrFileName)
                End If
                lblDownloading.Text = Language.ContactingServer
                Me.Refresh()
                System.Threading.Thread.Sleep(1000)
                lblDownloading.Text = Language.Downloading
                Me.Refresh()
                System.Threading.Thread.Sleep(1000)
                lobjClient.DownloadFile(lstrURL & "/" & lstrPath, Application.StartupPath & "/" & lstrFileName)
            End Using
            lblDownloading.Text = Language.Success
            Me.Refresh()
            System.Threading.Thread.Sleep(1000)
            ' The flag marks a completed download. An exception while deleting or downloading
            ' clears it instead, and the form closes in either case.
            gblnUpdateRequested = True
        Catch ex As Exception
            gblnUpdateRequested = False
        End Try
        Me.Close()

    End Sub
    Private Sub ckbDontAskAgain_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ckbDontAskAgain.CheckedChanged
        ' Flips the stored UpdateIgnore value based on the stored state, not on the checkbox's own
        ' Checked property.
        If GetCheckState("UpdateIgnore") <> CheckState.Checked Then
            SetRegistryKey("UpdateIgnore", "True")
        Else
            SetRegistryKey("UpdateIgnore", "False")
        End If
    End Sub
    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        ' Cancelling clears the flag, so no update is acted on.
        gblnUpdateRequested = False
        Me.Close()
    End Sub
    Private Sub llReleaseNotes_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles llReleaseNotes.LinkClicked
        ' The release-notes address is the server URI followed by the link label's Tag text.
        OpenDocument(GetServerURI() & CStr(llReleaseNotes.Tag))
    End Sub
End Class
