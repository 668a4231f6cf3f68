Option Strict On
Option Explicit On 

Imports System.Threading
Imports PriveTro.modTools

''' <summary>
''' Invisible, disabled form that exists to receive Windows session messages while the work runs on
''' its own thread.
''' </summary>
Public Class frmStartup

    Friend PopupControl As New System.Windows.Forms.Control
    Dim tMain As Thread
    Private Const ENDSESSION_LOGOFF As Long = &H80000000
    Private Const SC_SCREENSAVE As Integer = &HF140

    Private Sub frmStartup_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Main runs on a separate STA thread so this form's message loop stays free to answer
        ' shutdown messages.
        tMain = New System.Threading.Thread(AddressOf Main)
        tMain.SetApartmentState(ApartmentState.STA)
        tMain.Start()
    End Sub

    Private Shared WM_QUERYENDSESSION As Integer = &H11
    Private Shared WM_ENDSESSION As Integer = &H16

    Protected Overrides Sub WndProc(ByRef m As Message)
        If (m.Msg = WM_QUERYENDSESSION) Then

            ' During a critical process the result refuses the shutdown and a notice explains why;
            ' the base form, which would allow it, does not see this message.
            If gblnInCriticalProcess = False Then

                'Clean up and exit gracefully:
                gstrStatus = My.Resources.Language.NormalShutdownInProgress

                mobNotifyIcon.Icon = GetEmbeddedIcon("PriveTro.SyncStale.ico")
                'When shutting down, we want to be more responsive to events, so
                '  change the polling interval.
                gintState = State.TERMINATE
                ConfigTimers()

                ' We have to integrate our application with the shutdown.
                m.Result = New System.IntPtr(1)

                ' Do not exit, MS apps can get hung while we
                'do intense disk activity
            Else

                ShowNotice(My.Resources.Language.ToSafeguardYourBookmarks, 12, AddTrailing(CStr(GetRegistryKey("Root")), "/"c) & "help/faq.html#appclosing", "")
                m.Result = IntPtr.Zero
                Exit Sub

            End If

        ElseIf (m.Msg = WM_ENDSESSION) AndAlso m.WParam <> IntPtr.Zero Then
            m.Result = New System.IntPtr(1)
            ' WM_ENDSESSION with a non-zero wParam means the session is ending, so the form is
            ' disposed; with zero the shutdown was cancelled and the program goes on.
            Dispose()

        ElseIf (m.Msg = ENDSESSION_LOGOFF) Then
            m.Result = New System.IntPtr(1)
            Dispose()
        End If



        ' Every message but a refused WM_QUERYENDSESSION is still passed to the base form.
        MyBase.WndProc(m)
    End Sub
End Class
