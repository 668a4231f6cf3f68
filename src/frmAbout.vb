' Shows the program's about window: on load it fills read-only boxes from global version values
' and a serial number, fades itself in, and sets a global flag that stays true until the form is
' disposed; clicks on the link or logo pass an address to OpenDocument.
Option Explicit On
Option Strict Off

Public Class frmAbout

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        Me.Close()
    End Sub

    Private Sub frmAbout_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        gblnAboutShowing = True
        txtbClientVersion.Text = gintAppMajor.ToString & "." & gintAppMinor.ToString
        txtbServiceRelease.Text = gintAppRevision.ToString
        If gblnBetaVersion = True Then
            ' An integer build formatted with "0.0" always gains one decimal place, so a build of
            ' 3 shows as "3.0".
            txtbUpdateVersion.Text = gintAppBuild.ToString("0.0") & " - [beta]"
        Else
            txtbUpdateVersion.Text = gintAppBuild.ToString("0.0")
        End If
        txtbSerialNumber.Text = GetSerialNumber()

        'SET TRANSPARENCY
        Dim i As Integer
        ' Opacity climbs in 400 steps from 0.0025 to exactly 1; DoEvents repaints each step, so
        ' Load returns only after the fade ends.
        For i = 1 To 400
            Me.Opacity = i / 400
            System.Windows.Forms.Application.DoEvents()
        Next i

        SetWorkingMemory(glngMaxMemory, glngMinMemory)
    End Sub
    Private Sub LinkLabel_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles LinkLabel.LinkClicked
        Try
            OpenDocument("http://www.softwarevendor.example")
        Catch ex As Exception
            Throw ex
        End Try
    End Sub
    Private Sub frmAbout_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Disposed
        ' Clearing the flag here, not on close, keeps it true until the form is disposed.
        gblnAboutShowing = False
        SetWorkingMemory(glngMaxMemory, glngMinMemory)
    End Sub
    Private Sub pbBMSLogo_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles pbBMSLogo.Click
        Try
            OpenDocument(GetServerURI)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    Private Sub TextBox1_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TextBox1.TextChanged

    End Sub
End Class
