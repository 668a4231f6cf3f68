''' <summary>
''' Status window that reports how long the program has run, when it started, how long until the
''' next automatic sync, how many syncs have been done and how many bookmarks are being synced. It
''' reads this from shared state kept elsewhere: the start and last-sync times, the interval of
''' mobTimer, gintState, gstrStatus, gintSequenceNumber and mobBookmarks. Load fills the first
''' values, and tmrStatus then refreshes them on each tick while the form is visible. Closing is
''' cancelled so the form is only hidden and its timer stopped; showing it again restarts the timer,
''' and gblnStatusShowing tracks whether the form is loaded.
''' </summary>
Public Class frmStatus
    Dim Today As DateTime = Now
    Dim TimeRemaining As TimeSpan
    Dim Uptime As System.TimeSpan
    Dim AutoSyncInterval As System.TimeSpan = New System.TimeSpan
    Dim TimeSinceLastSync As TimeSpan

    Public Sub New()
        MyBase.New()

        ' The UI culture is set before InitializeComponent so that resource lookups made while
        ' building the controls, and later My.Resources.Language strings, use the language stored
        ' in the registry.
        System.Threading.Thread.CurrentThread.CurrentUICulture = New System.Globalization.CultureInfo(CStr(GetRegistryKey("Language")))
        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

    ''' <summary>
    ''' Only strings looked up after this call use the new language; text already placed on controls
    ''' is left as it was.
    ''' </summary>
    Friend Sub UpdateUICulture()
        System.Threading.Thread.CurrentThread.CurrentUICulture = New System.Globalization.CultureInfo(CStr(GetRegistryKey("Language")))
    End Sub

    Private Sub frmStatus_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        gblnStatusShowing = True
        ' Interval is in milliseconds, so 600000 becomes 600 seconds, that is 10 minutes.
        AutoSyncInterval = TimeSpan.FromSeconds(mobTimer.Interval / 1000)
        TimeSinceLastSync = Now.Subtract(gdtLastSync)
        TimeRemaining = AutoSyncInterval.Subtract(TimeSinceLastSync)
        Uptime = Now.Subtract(gdtStartTime)
        ' Load shows a plain plural hours/minutes/seconds text without days; the first tick
        ' replaces it with the day-aware wording.
        Me.txtbUptime.Text = Convert.ToString(Uptime.Hours) & " hours " & Convert.ToString(Uptime.Minutes) & " minutes " & Convert.ToString(Uptime.Seconds) & " seconds"
        Me.txtbRunningSince.Text = Format(gdtStartTime, System.Globalization.CultureInfo.CurrentCulture.DateTimeFormat.FullDateTimePattern)
        ' The same global limits are passed here and again when the form is disposed.
        Call SetWorkingMemory(glngMaxMemory, glngMinMemory)
    End Sub

    ''' <summary>
    ''' Close goes through frmStatus_Closing, which cancels it, so this button only hides the form.
    ''' </summary>
    Private Sub Button3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button3.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' Values below 100 mean a sync is running, so the last-synced box is hidden; 100 or more shows
    ''' the text held in gstrStatus.
    ''' </summary>
    Public Sub UpdateStatus(ByVal PercentComplete As Integer)
        If PercentComplete < 100 Then
            lblProgress.Text = My.Resources.Language.SyncProgress : txtbLastSynced.Visible = False
        Else
            lblProgress.Text = My.Resources.Language.LastSync : txtbLastSynced.Visible = True
            txtbLastSynced.Text = gstrStatus
        End If
    End Sub

    ''' <summary>
    ''' Because Closing always cancels, this runs only when the form is disposed directly rather
    ''' than closed.
    ''' </summary>
    Private Sub frmStatus_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Disposed
        gblnStatusShowing = False
        Call SetWorkingMemory(glngMaxMemory, glngMinMemory)
    End Sub

    Private Sub llViewAccount_LinkClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles llViewAccount.LinkClicked
        Try
            ' The profile page path is appended to the server base URI.
            OpenDocument((GetServerURI() & "common/profile.php"))
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    Friend Sub UpdateStatus(ByVal Message As String)
    End Sub

    ''' <summary>
    ''' Recomputes every figure from the global times on each tick instead of keeping a running
    ''' count, so the display cannot drift from the clock.
    ''' </summary>
    Private Sub tmrStatus_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tmrStatus.Tick

        ' mobTimer is checked here; without it the interval from Load or the last tick is kept.
        If mobTimer IsNot Nothing Then
            AutoSyncInterval = TimeSpan.FromSeconds(mobTimer.Interval / 1000)
        End If
        TimeSinceLastSync = Now.Subtract(gdtLastSync)
        TimeRemaining = AutoSyncInterval.Subtract(TimeSinceLastSync)
        Uptime = Now.Subtract(gdtStartTime)
        TimeSinceLastSync = Now.Subtract(gdtLastSync)
        TimeRemaining = AutoSyncInterval.Subtract(TimeSinceLastSync)
        ' Once the interval has passed and no sync has started, the remaining time would be
        ' negative, so it is held at zero.
        If TimeRemaining < TimeSpan.Zero Then TimeRemaining = TimeSpan.Zero
        Uptime = Now.Subtract(gdtStartTime)
        ' Picks singular or plural wording from days, hours and minutes; for example 1 day, 1
        ' hour, 5 minutes takes the Days = 1, Hours = 1, Minutes <> 1 branch and reads "1 day 1
        ' hour 5 minutes ...". Two days or more uses "hour(s)" and "minute(s)" instead.
        If Uptime.Days >= 2 Then
            Me.txtbUptime.Text = Convert.ToString(Uptime.Days) & " days " & Convert.ToString(Uptime.Hours) & " hour(s) " & Convert.ToString(Uptime.Minutes) & " minute(s) " & Convert.ToString(Uptime.Seconds) & " seconds"
        ElseIf Uptime.Days = 1 And Uptime.Hours <> 1 And Uptime.Minutes <> 1 Then
            Me.txtbUptime.Text = Convert.ToString(Uptime.Days) & " day " & Convert.ToString(Uptime.Hours) & " hours " & Convert.ToString(Uptime.Minutes) & " minutes " & Convert.ToString(Uptime.Seconds) & " seconds"
        ElseIf Uptime.Days = 1 And Uptime.Hours <> 1 And Uptime.Minutes = 1 Then
            Me.txtbUptime.Text = Convert.ToString(Uptime.Days) & " day " & Convert.ToString(Uptime.Hours) & " hours " & Convert.ToString(Uptime.Minutes) & " minute " & Convert.ToString(Uptime.Seconds) & " seconds"
        ElseIf Uptime.Days = 1 And Uptime.Hours = 1 And Uptime.Minutes <> 1 Then
            Me.txtbUptime.Text = Convert.ToString(Uptime.Days) & " day " & Convert.ToString(Uptime.Hours) & " hour " & Convert.ToString(Uptime.Minutes) & " minutes " & Convert.ToString(Uptime.Seconds) & " seconds"
        ElseIf Uptime.Days = 1 And Uptime.Hours = 1 And Uptime.Minutes = 1 Then
            Me.txtbUptime.Text = Convert.ToString(Uptime.Days) & " day " & Convert.ToString(Uptime.Hours) & " hour " & Convert.ToString(Uptime.Minutes) & " minute " & Convert.ToString(Uptime.Seconds) & " seconds"
        ElseIf Uptime.Days = 0 And Uptime.Hours >= 2 And Uptime.Minutes <> 1 Then
            Me.txtbUptime.Text = Convert.ToString(Uptime.Hours) & " hours " & Convert.ToString(Uptime.Minutes) & " minutes " & Convert.ToString(Uptime.Seconds) & " seconds"
        ElseIf Uptime.Days = 0 And Uptime.Hours >= 2 And Uptime.Minutes = 1 Then
            Me.txtbUptime.Text = Convert.ToString(Uptime.Hours) & " hours " & Convert.ToString(Uptime.Minutes) & " minute " & Convert.ToString(Uptime.Seconds) & " seconds"
        ElseIf Uptime.Days = 0 And Uptime.Hours = 1 And Uptime.Minutes <> 1 Then
            Me.txtbUptime.Text = Convert.ToString(Uptime.Hours) & " hour " & Convert.ToString(Uptime.Minutes) & " minutes " & Convert.ToString(Uptime.Seconds) & " seconds"
        ElseIf Uptime.Days = 0 And Uptime.Hours = 1 And Uptime.Minutes = 1 Then
            Me.txtbUptime.Text = Convert.ToString(Uptime.Hours) & " hour " & Convert.ToString(Uptime.Minutes) & " minute " & Convert.ToString(Uptime.Seconds) & " seconds"
        ElseIf Uptime.Days = 0 And Uptime.Hours = 0 And Uptime.Minutes >= 2 Then
            Me.txtbUptime.Text = Convert.ToString(Uptime.Minutes) & " minutes " & Convert.ToString(Uptime.Seconds) & " seconds"
        ElseIf Uptime.Days = 0 And Uptime.Hours = 0 And Uptime.Minutes = 1 Then
            Me.txtbUptime.Text = Convert.ToString(Uptime.Minutes) & " minute " & Convert.ToString(Uptime.Seconds) & " seconds"
        ElseIf Uptime.Days = 0 And Uptime.Hours = 0 And Uptime.Minutes = 0 Then
            Me.txtbUptime.Text = Convert.ToString(Uptime.Seconds) & " seconds"
        End If
        Me.txtbRunningSince.Text = Format(gdtStartTime, System.Globalization.CultureInfo.CurrentCulture.DateTimeFormat.FullDateTimePattern)
        ' Status lines are updated only once the tray context menu exists; the AutoSync item's
        ' check mark decides between a countdown and the disabled message.
        If mobContextMenu IsNot Nothing Then
            If mobContextMenu.MenuItems.Item(MenuItems.AutoSync).Checked = True Then
                'UPDATE STATUS WINDOW WITH TIMER INFO
                If gintState <> State.IDLE Then
                    ' While not idle, the live status goes in the message box, and the last-synced
                    ' box says a sync is in progress. When idle with auto-sync on, hours are
                    ' folded into minutes, so 1 hour 5 minutes 20 seconds remaining reads "65
                    ' minutes 20 seconds".
                    Me.txtbStatusMessage.Text = gstrStatus : txtbLastSynced.Text = My.Resources.Language.SynchronizationInProgress
                Else : Me.txtbStatusMessage.Text = String.Format("{0:#}", Convert.ToString(TimeRemaining.Minutes + (TimeRemaining.Hours * 60)) & " minutes " & Convert.ToString(TimeRemaining.Seconds) & " seconds until next auto-sync") : txtbLastSynced.Text = gstrStatus
                End If
            Else
                If gintState <> State.IDLE Then
                    Me.txtbStatusMessage.Text = gstrStatus : txtbLastSynced.Text = My.Resources.Language.SynchronizationInProgress
                Else : Me.txtbStatusMessage.Text = My.Resources.Language.AutoSyncDisabled : txtbLastSynced.Text = gstrStatus
                End If
            End If
        End If


        ' A sequence number of zero or less is shown as never having synchronized.
        If gintSequenceNumber > 0 Then
            Me.lblStatus1.Text = My.Resources.Language.YouHaveSynchronized & " " & gintSequenceNumber.ToString & " " & My.Resources.Language.SinceRegistering
        Else : Me.lblStatus1.Text = My.Resources.Language.YouHaventSynchronized
        End If
        ' An empty bookmark collection is reported as still being counted, not as zero bookmarks.
        If mobBookmarks.Count = 0 Then
            Me.lblStatus2.Text = My.Resources.Language.CalculatingTheNumberOfBookmarks
        Else : Me.lblStatus2.Text = My.Resources.Language.YouHave & " " & mobBookmarks.Count.ToString & " " & My.Resources.Language.BookmarksBeingSynchronized
        End If
    End Sub

    Private Sub frmStatus_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles Me.Closing
        ' Cancelling keeps the form and its state alive for reuse; the timer is stopped so hidden
        ' updates do not run.
        e.Cancel = True : tmrStatus.Enabled = False : Me.Hide()
    End Sub

    Private Sub frmStatus_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.GotFocus

    End Sub

    Private Sub frmStatus_VisibleChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.VisibleChanged
        ' Only becoming visible restarts the timer; hiding relies on the Closing handler to stop
        ' it.
        If Me.Visible = True Then
            tmrStatus.Enabled = True
        End If
    End Sub

    Private Sub btnTestButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnTestButton.Click
        mobFFBrowser.TriggerImportBookmarksHTML(False)

    End Sub


End Class
