Imports System.Runtime.InteropServices
Imports System.Timers

''' <summary>
''' The state machine run by mobTimer, and the popups and keyboard hook it starts.
''' </summary>
Partial Module modMain
    Public gblnFirstTime As Boolean = False

    Private Sub mobTimer_Elapsed(ByVal sender As Object, ByVal e As ElapsedEventArgs) Handles mobTimer.Elapsed
        Dim strResponse As String
        mobTimer.Stop()
        Try
            Select Case gintState
                Case State.START
                    gintSequenceNumber = GetSequenceNumber()
                    SetupFileWatchers()
                    gintState = If(Server.IsConnectionAvailable(), If(blnInitComplete, State.SYNC, State.INIT), State.RETRY)

                Case State.CFG
                    'Waiting for the wizard's credentials

                Case State.LOGIN
                    If Wizard.frmStateLogin.Visible OrElse Not CheckCredentials() Then Exit Select
                    gstrStatus = My.Resources.Language.LoggingIn
                    gintConnectProgress = 30
                    UpdateConnectPage()
                    strResponse = Server.RequestServerBookmarks(True)
                    If strResponse Is Nothing Then
                        UpdateConnectPage()
                    ElseIf Server.ParseServerResponse(strResponse) Then
                        gintConnectProgress = 100
                        UpdateConnectPage()
                        PopupControl.Invoke(New MethodInvoker(AddressOf Wizard.ShowReady))
                        SetupFileWatchers()
                        blnInitComplete = False
                        gintState = State.INIT
                    Else
                        ReturnToLogin()
                    End If

                Case State.INIT
                    SyncInit()

                Case State.RETRY
                    If Server.IsConnectionAvailable() Then gintState = If(blnInitComplete, State.SYNC, State.INIT)

                Case State.IDLE
                    If gblnAutoSyncSelected Then gintState = State.SYNC

                Case State.WAIT
                    gintState = State.SYNC

                Case State.SYNC
                    SyncNow()

                Case State.SYNCW
                    SyncWrite()

                Case State.TERMINATE
                    If gblnInCriticalProcess = False Then
                        Synchronizer.StopFSWatchers()
                        PopupControl.Invoke(New MethodInvoker(AddressOf ExitApplication))
                        Exit Sub
                    End If
            End Select
        Catch Ex As Exception
            LogIT(Ex.ToString, EventLogEntryType.Error)
            gblnInCriticalProcess = False
            gintState = State.RETRY
        End Try
        ConfigTimers()
    End Sub

    ''' <summary>
    ''' Asks the server for the account's whole set. False, with the state set, when there is no
    ''' answer (RETRY) or the server refused the login (back to the login page).
    ''' </summary>
    Private Function ReadServerBookmarks() As Boolean
        mobNotifyIcon.Text = My.Resources.Language.DownloadingBookmarksFromServer
        Dim strResponse As String = Server.RequestServerBookmarks(True)
        If strResponse Is Nothing Then
            gintState = State.RETRY
        ElseIf Server.ParseServerResponse(strResponse) Then
            Return True
        ElseIf gstrStatus = "UnknownEmail" Or gstrStatus = "UnknownPassword" Then
            ReturnToLogin()
        Else
            gstrStatus = My.Resources.Language.ServerResponseInvalid
            gintState = State.RETRY
        End If
        Return False
    End Function

    Private Sub ReturnToLogin()
        If gstrStatus = "UnknownEmail" Then
            PopupControl.Invoke(New BadEmailHandler(AddressOf Wizard.frmStateLogin.BadEmail))
        Else
            PopupControl.Invoke(New BadPasswordHandler(AddressOf Wizard.frmStateLogin.BadPassword))
        End If
        gintState = State.CFG
    End Sub

    Private Sub UpdateConnectPage()
        PopupControl.Invoke(New UpdateConnectStatusHandler(AddressOf Wizard.frmStateConnect.UpdateConnectStatus))
        PopupControl.Invoke(New UpdateConnectProgressHandler(AddressOf Wizard.frmStateConnect.UpdateConnectProgress))
    End Sub

    ''' <summary>
    ''' First full sync: every selected browser merged into one set, then joined with the server's
    ''' set as the user chose in frmIntroMerge (or the stored DefaultMergeAction).
    ''' </summary>
    Private Sub SyncInit()
        gblnInCriticalProcess = True
        Synchronizer.StopFSWatchers()
        gstrStatus = My.Resources.Language.BuildingMasterBookmarkset
        Synchronizer.LoadLocalBookmarks()
        Synchronizer.BuildMasterBookmarkSet()
        gblnInCriticalProcess = False
        If Not ReadServerBookmarks() Then Exit Sub

        Dim strAction As String = GetIntroMergeFlag()
        If strAction = "" And mobServerBookmarks.Count > 0 Then
            If mobBookmarks.Count = 0 Then
                strAction = "OWLocal"
                PopupControl.Invoke(New MethodInvoker(AddressOf New frmMerge().Show))
            Else
                Dim frm As New frmIntroMerge
                PopupControl.Invoke(New Func(Of DialogResult)(AddressOf frm.ShowDialog))
                strAction = If(frm.rbOverwriteLocal.Checked, "OWLocal", If(frm.rbOverwriteServer.Checked, "OWServer", "Merge"))
            End If
        End If

        gblnInCriticalProcess = True
        Synchronizer.FlushAddDelete()
        Select Case strAction
            Case "OWLocal"
                Synchronizer.DiffBookmarks(TokenState.LOCALSTALE)
                Synchronizer.ApplyDifferences(TokenState.LOCALSTALE)
            Case "OWServer"
                Synchronizer.DiffBookmarks(TokenState.SERVERSTALE)
                If PostChanges(True) Then Synchronizer.ApplyDifferences(TokenState.SERVERSTALE)
            Case Else
                Synchronizer.MergeBookmarkSets(mobBookmarks, mobServerBookmarks)
                If PostChanges() Then
                    Synchronizer.ApplyMergedData(mobAddBookmarks, mobBookmarks)
                    Synchronizer.ApplyMergedData(mobAddBookmarks, mobServerBookmarks)
                End If
        End Select
        gblnInCriticalProcess = False
        If gintState = State.INIT Then
            blnInitComplete = True
            gintState = State.SYNCW
        End If
    End Sub

    ''' <summary>
    ''' Sends the add and delete lists; without an answer the state goes to RETRY.
    ''' </summary>
    Private Function PostChanges(Optional ByVal FlushServer As Boolean = False) As Boolean
        If mobAddBookmarks.Count = 0 And mobDeleteBookmarks.Count = 0 And Not FlushServer Then Return True
        mobNotifyIcon.Text = My.Resources.Language.UploadingBookmarksToServer
        If Server.PostBookmarksToServer(FlushServer) Then Return True
        gintState = State.RETRY
        Return False
    End Function

    ''' <summary>
    ''' Synchronize: local adds and deletes since the last sync go to the server, then the server's
    ''' set becomes the master set that SYNCW writes to every browser.
    ''' </summary>
    Private Sub SyncNow()
        gblnInCriticalProcess = True
        gblnSyncCurrent = False
        mobNotifyIcon.Icon = GetEmbeddedIcon("PriveTro.SyncRotate1.ico")
        mobNotifyIcon.Text = My.Resources.Language.Synchronizing
        Synchronizer.StopFSWatchers()
        MergeLocalChanges()
        gblnInCriticalProcess = False
        If Not ReadServerBookmarks() Then Exit Sub

        gblnInCriticalProcess = True
        Synchronizer.FlushAddDelete()
        Synchronizer.DiffBookmarks(TokenState.MERGE)
        If PostChanges() Then
            Synchronizer.ApplyDifferences(TokenState.MERGE)
            Synchronizer.FlushAddDelete()
            Synchronizer.DiffBookmarks(TokenState.LOCALSTALE)
            Synchronizer.ApplyDifferences(TokenState.LOCALSTALE)
            gintState = State.SYNCW
        End If
        gblnInCriticalProcess = False
    End Sub

    ''' <summary>
    ''' Every selected browser is read again; the master set as the last sync left it then takes
    ''' each browser's own adds and deletes since then, so that a bookmark deleted in one browser
    ''' is not brought back by another, and a change made in several browsers at once is kept.
    ''' </summary>
    Private Sub MergeLocalChanges()
        Synchronizer.LoadLocalBookmarks()
        If mobMasterCopy.Count = 0 Then
            Synchronizer.BuildMasterBookmarkSet()
            Exit Sub
        End If
        Dim objAdd As New Hashtable, objDelete As New Hashtable
        Dim arrSets() As Hashtable = {Nothing, mobIEBrowser.Bookmarks, mobFFBrowser.Bookmarks, mobNSBrowser.Bookmarks, mobMZBrowser.Bookmarks, mobOPBrowser.Bookmarks}
        For intBrowser As Int32 = BrowserType.IE To BrowserType.Opera
            If garrSyncBrowser(intBrowser) Then
                Synchronizer.CopyTo(mobMasterCopy, mobBookmarks)
                Synchronizer.DiffBookmarkSets(arrSets(intBrowser), TokenState.MASTERSTALE)
                Synchronizer.ApplyMergedData(mobAddBookmarks, objAdd)
                Synchronizer.ApplyMergedData(mobDeleteBookmarks, objDelete)
            End If
        Next
        Synchronizer.CopyTo(mobMasterCopy, mobBookmarks)
        Synchronizer.CopyTo(objAdd, mobAddBookmarks)
        Synchronizer.CopyTo(objDelete, mobDeleteBookmarks)
        Synchronizer.ApplyDifferences(TokenState.LOCALSTALE)
    End Sub

    ''' <summary>
    ''' The master set goes to the popups and every selected browser; the sync is then complete.
    ''' </summary>
    Private Sub SyncWrite()
        mobNotifyIcon.Text = My.Resources.Language.RefreshingPopupMenus
        LoadPopups()
        mobNotifyIcon.Text = My.Resources.Language.UpdatingBrowsers
        'Every browser was read again, so every one is written, the one that started the sync too
        gintSyncTriggeredBy = 0
        Synchronizer.WriteBookmarks()
        If gblnWriteXBELControlFile Then ControlFile.Write(mobBookmarks, BrowserType.MasterSet)
        'Kept under each bookmark's name as it now is: ReplaceIllegalCharacters renames a bookmark under its old key
        mobMasterCopy.Clear()
        For Each objBookmark As BMSBookmark In mobBookmarks.Values
            mobMasterCopy(AddTrailing(objBookmark.Path, "\"c) & objBookmark.Name & objBookmark.URL) = objBookmark
        Next
        SetSequenceNumber(gintToken + 1)
        gdtLastSync = Now
        SetRegistryKey("LastSynced", Now.ToUniversalTime.ToString)
        gstrStatus = My.Resources.Language.LastSynced & " " & Now.ToString
        BMSTools_AutoBackup()
        Synchronizer.StartFSWatchers()
        gblnSyncCurrent = True
        mobNotifyIcon.Text = Left(gstrStatus, 63)
        gintState = State.IDLE
    End Sub

    ''' <summary>
    ''' Builds the search pane's tree and the bookmark menu from the master set, on the UI thread.
    ''' </summary>
    Friend Sub LoadPopups()
        If PopupControl.InvokeRequired Then
            PopupControl.Invoke(New UpdatePopupMenu(AddressOf LoadPopups))
            Exit Sub
        End If
        If BookTree Is Nothing Then BookTree = New frmPopup
        BookTree.SetSortAsc()
        BookTree.LoadAllNodes()
        PopupMenu.Datasource = BookTree.tvPopup
        PopupMenu.LoadAllMenuNodes()
    End Sub

    ''' <summary>
    ''' Rebuilds the bookmark menu (run on its own thread by frmSettings).
    ''' </summary>
    Friend Sub RebuildPopup()
        PopupControl.Invoke(New UpdatePopupMenu(AddressOf PopupMenu.LoadAllMenuNodes))
    End Sub

#Region "Keyboard hook: Shift-Ctrl-B"
    Private Delegate Function LowLevelKeyboardProc(ByVal nCode As Integer, ByVal wParam As IntPtr, ByVal lParam As IntPtr) As IntPtr
    Private Declare Function SetWindowsHookEx Lib "user32" Alias "SetWindowsHookExA" (ByVal idHook As Integer, ByVal lpfn As LowLevelKeyboardProc, ByVal hMod As IntPtr, ByVal dwThreadId As Integer) As IntPtr
    Private Declare Function UnhookWindowsHookEx Lib "user32" (ByVal hHook As IntPtr) As Boolean
    Private Declare Function CallNextHookEx Lib "user32" (ByVal hHook As IntPtr, ByVal nCode As Integer, ByVal wParam As IntPtr, ByVal lParam As IntPtr) As IntPtr
    Private Const WH_KEYBOARD_LL As Integer = 13
    Private Const WM_KEYDOWN As Integer = &H100
    Private mhHook As IntPtr = IntPtr.Zero
    Private mobHookProc As LowLevelKeyboardProc = AddressOf KeyboardProc

    ''' <summary>
    ''' A global hook needs user32; where it is missing the hotkey is simply not there.
    ''' </summary>
    Friend Sub HookKeyboard()
        Try
            mhHook = SetWindowsHookEx(WH_KEYBOARD_LL, mobHookProc, IntPtr.Zero, 0)
        Catch Ex As Exception
            LogIT("Keyboard hook unavailable: " & Ex.Message, EventLogEntryType.Information)
        End Try
    End Sub

    Friend Sub UnhookKeyboard()
        Try
            If mhHook <> IntPtr.Zero Then UnhookWindowsHookEx(mhHook)
            mhHook = IntPtr.Zero
        Catch Ex As Exception
        End Try
    End Sub

    Private Function KeyboardProc(ByVal nCode As Integer, ByVal wParam As IntPtr, ByVal lParam As IntPtr) As IntPtr
        If nCode >= 0 AndAlso wParam.ToInt32() = WM_KEYDOWN AndAlso Marshal.ReadInt32(lParam) = Keys.B AndAlso Control.ModifierKeys = (Keys.Shift Or Keys.Control) Then
            ShowHiddenSearchPane()
        End If
        Return CallNextHookEx(mhHook, nCode, wParam, lParam)
    End Function

    ''' <summary>
    ''' Shift-Ctrl-B: the tray icon is shown again and the search pane opens.
    ''' </summary>
    Friend Sub ShowHiddenSearchPane()
        SetRegistryKey("HideTrayIcon", "False")
        mobNotifyIcon.Visible = True
        mobContextMenu.MenuItems(MenuItems.ExitApplication - 8).Checked = False
        BMSTools_Search(Nothing, EventArgs.Empty)
    End Sub
#End Region
End Module
