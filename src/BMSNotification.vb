Option Strict On
Option Explicit On 

Imports System.Windows.Forms


Public Class BMSNotification

    Public Message As String
    Public Title As String
    Public DisplayTime As Integer
    Public URL As String

    Public Sub New()

    End Sub

    Public Sub ShowNotice()
        ' The notice window is made and shown on the program's UI thread, whose message loop runs
        ' it; the caller does not wait for it to close.
        If PopupControl.InvokeRequired Then
            PopupControl.BeginInvoke(New MethodInvoker(AddressOf ShowNotice))
            Return
        End If

        ' Runs only on Windows 5.1 or later (6.1 passes, 5.0 does not) and only when no notice is
        ' already showing.
        If (Environment.OSVersion.Version.Major > 5 Or (Environment.OSVersion.Version.Major = 5 And Environment.OSVersion.Version.Minor >= 1)) AndAlso gblnNoticeShowing = False Then
            Try
                ' Enforces a minimum of 5 seconds and stores it back. For example 12 becomes a
                ' 12000 ms timer interval.
                If DisplayTime < 5 Then DisplayTime = 5

                Dim objNotice As New frmNotice
                objNotice.txtbNotice.Text = Message
                objNotice.lnkMoreInfo.Tag = URL
                If Title <> "" Then objNotice.txtbTitle.Text = Title
                objNotice.tmrDisplay.Interval = DisplayTime * 1000
                objNotice.Show()
            Catch ex As Exception
            End Try
        End If

    End Sub

End Class
