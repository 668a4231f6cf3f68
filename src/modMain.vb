Imports Microsoft.Win32
Imports System
Imports System.Globalization
Imports System.Threading
Imports System.IO
Imports System.Collections
Imports System.Diagnostics
Imports System.Windows.Forms
Imports System.Timers
Imports System.Xml
Imports System.Web

Partial Module modMain
    Public gintAppMajor As Integer = 3 '3.0
    Public gintAppMinor As Integer = 0
    Public gintAppRevision As Integer = 0
    Public gintAppBuild As Double = 11.2
    Public gstrAppAgent As String = "SyncIT/3.0.0"
    Public gblnBetaVersion As Boolean = True
    Public glngMaxMemory As Long = 750000
    Public glngMinMemory As Long = 100000
    Friend WithEvents mobNotifyIcon As NotifyIcon
    Friend mobIEBrowser As New IEBrowser
    Friend mobFFBrowser As New FFBrowser
    Friend mobNSBrowser As New NSBrowser
    Friend mobMZBrowser As New MZBrowser
    Friend mobOPBrowser As New OPBrowser
    Friend mobCMBrowser As New CMBrowser
    Friend WithEvents Synchronizer As New BMSSynchronizer
    Friend ControlFile As New BMSXML
    Friend Server As New BMSServer
    Friend mobBookmarks As New Hashtable(5000, 1)
    Friend mobAddBookmarks As New Hashtable(5000, 1)
    Friend mobDeleteBookmarks As New Hashtable(5000, 1)
    Friend mobServerBookmarks As New Hashtable(5000, 1)
    Friend mobMasterCopy As New Hashtable(5000, 1)
    Friend mobServerSubscriptions As New Hashtable(5000, 1)
    Friend mobIllegalAddBookmarks As New Hashtable(100, 1)
    Friend mobIllegalDeleteBookmarks As New Hashtable(100, 1)
    Friend mobExcludedBookmarks As New Hashtable(100, 1)
    Friend mobAddBank As New Hashtable(5000, 1)
    Friend mobDeleteBank As New Hashtable(5000, 1)

    Public gstrStatus As String
    Public gintState As Int32
    Public gintToken As Int64
    Public gintSequenceNumber As Int64
    Public gblnDebug As Boolean
    Public gdtLastSync As DateTime
    Public gchrReplacementCharacter As Char
    Public gdtStartTime As DateTime = DateTime.Now
    Public gchrSortPrefix As Char
    Public gintDefaultBrowser As Int32
    Public gintConnectProgress As Int32
    Public gintSelectedBrowsers As Int32
    Public gintAutoHideDelay As Int32
    Public glngAutoSyncInterval As Int64
    Public garrSubscriptionIDs As New ArrayList

    Private Const MAX_BROWSERS As Int32 = 6
    Public gblnStatusShowing As Boolean = False
    Public gblnPopupShowing As Boolean = False
    Public gblnBookTreeShowing As Boolean = False
    Public gblnAboutShowing As Boolean = False
    Public gblnSettingsShowing As Boolean = False
    Public gblnContextMenuShowing As Boolean = False
    Public gblnNoticeShowing As Boolean = False
    Public gblnShowNotice As Boolean = False
    Public gblnPopupMenuShowing As Boolean = False
    Public gblnUpdateRequested As Boolean = False
    Public gblnWriteXBELControlFile As Boolean = False
    Public OnNorvoVik As Boolean = False
    Public OnPriveTro As Boolean = False
    Public gblnInCriticalProcess As Boolean = False
    Public gblnAutoSyncSelected As Boolean = False

    Public garrSyncBrowser(MAX_BROWSERS) As Boolean
    Public garrIsBrowserCurrent(MAX_BROWSERS) As Boolean

    Public gintSyncTriggeredBy As Int32
    Public gblnSyncCurrent As Boolean
    Friend WithEvents BookTree As frmPopup
    Friend WithEvents PopupMenu As New BMSContextMenu
    Friend WithEvents mobContextMenu As ContextMenu
    Friend WithEvents mobContextMenu2 As New ContextMenuStrip
    Friend WithEvents Wizard As New BMSWizard
    Friend WithEvents mobTimer As System.Timers.Timer
    Private mobMenuDelay As System.Windows.Forms.Timer
    Private Persist As New BMSPersist
    Friend frmStatus As New frmStatus
    Friend PopupControl As New Control

    Public blnInitComplete As Boolean = False

    Public Enum BrowserType
        IE = 1
        Firefox = 2
        Netscape = 3
        Mozilla = 4
        Opera = 5
        AOL = 6
        MasterSet = 7
    End Enum

    Public Structure mSubscription
        Dim ID As Int32
        Dim Name As String
        Dim Banner As String
    End Structure

    Public Enum State
        ' Uninitialized state
        START = 0 'Uninitialized State

        ' CFG - Read settings and configuration
        CFG = 1 'Begin Configuration State

        ' LOGIN - Await credentials
        LOGIN = 3 'Begin Login to Server State

        ' INIT - Initialize Bookmark store and write the control file. Perform full sync.
        INIT = 4 'Initialize

        ' RETRY - In the event that the server is not available, retry in 2 minutes.
        RETRY = 5 'Wait for 2 minutes for retry

        ' IDLE - Nothing changed. Wait for UIDLE timer or user initiated request.
        IDLE = 6 'IDLE State

        ' WAIT - Requested sync or bookmark change detected. Wait for IDLE timer.
        WAIT = 7 'Wait for IDLE timer to reach zero

        ' SYNC - Server sync initiated and in progress; sending and receiving XML data.
        SYNC = 8 'Sync operation initiated to server

        ' SYNCW - Server sync sending data to be written to browsers/XBEL.
        SYNCW = 9 'Synchroniztion completed, Synchronizer writing bookmarks to clients

        ' TERMINATE - User initiate termination or service shutting down
        TERMINATE = 10 'Terminate State
    End Enum

    Public Enum TokenState
        LOCALSTALE = 0
        SERVERSTALE = 1
        MASTERSTALE = 2
        BROWSERSTALE = 3
        MERGE = 4
    End Enum

    Public Enum DefaultMergeAction
        AlwaysAsk = 0
        AlwaysMergeBookmarks = 1
        PreferServerBookmarks = 2
        PreferLocalBookmarks = 3
    End Enum

    Public Enum IllegalChars
        Ignore = 0
        Replace = 1
    End Enum

    Public Enum FolderType
        Normal = 0
        Subscription = 1
        MiniBanner = 2
    End Enum

    Public Enum MenuItems
        SyncNow = 0
        AutoSync = 1
        Search = 3
        Organize = 4
        Tools = 5
        Status = 7
        Settings = 8
        Subscribe = 10
        TellAFriend = 11
        Clusters = 12
        About = 14
        Help = 15
        ExitApplication = 17
    End Enum

    Public Enum SubMenuItems
        Deleted = 0
        Duplicate = 1
        DeadLinks = 2
        Toolbar = 3
        Backup = 5
        Restore = 6
    End Enum

    Delegate Sub UpdatePopupMenu()
    Delegate Sub UpdateStatus()
    Delegate Sub UpdateSearchTreeHandler()
    Delegate Sub UpdatetvPopupHandler()
    Delegate Sub UpdatetvSortHandler()
    Delegate Sub UpdateConnectStatusHandler()
    Delegate Sub UpdateConnectProgressHandler()
    Delegate Sub BadPasswordHandler()
    Delegate Sub BadEmailHandler()
    Delegate Sub UpdateUICultureHandler()

Public Sub Main()
    Try
        Thread.CurrentThread.CurrentUICulture = New CultureInfo(CStr(GetRegistryKey("Language")))

        If Check4Updates() = True Then
            ExitApplication()
            Exit Sub
        End If


        gchrReplacementCharacter = " "c
        mobNotifyIcon = New NotifyIcon
        mobNotifyIcon.Visible = False
        mobNotifyIcon.Icon = GetEmbeddedIcon("PriveTro.SyncStale.ico")


        'Create/Load Context Menu
        mobContextMenu = New ContextMenu
        CreateContextMenu()
        mobNotifyIcon.ContextMenu = mobContextMenu

        'Set up state and working timers
        SetUpTimers()

        'Set up initial states
        modTools.Initialization()

        'Are we registered and connected to the server
        mobNotifyIcon.Text = My.Resources.Language.Initializing
        mobNotifyIcon.Visible = True

        If CheckCredentials() = False Then
            Wizard.frmStateIntro.Show()
            Wizard.frmStateConnect.Hide()
            Wizard.frmStateReady.Hide()
            Wizard.frmStateLogin.Hide()
            gintState = State.CFG
        Else
            'Load the configuration
            If gblnWriteXBELControlFile Then
                ControlFile.ReadExclude()
            End If
            gintState = State.START
        End If

        ConfigTimers()

        SetWorkingMemory(glngMaxMemory, glngMinMemory)

        'The state machine's timer thread hands UI work to this control's thread
        PopupControl.CreateControl()
        HookKeyboard()

        'Start Message Pump
        Application.Run()
    Catch DisposedEx As ObjectDisposedException
    Catch WebEx As Net.WebException
        mobNotifyIcon.Icon = GetEmbeddedIcon("PriveTro.SyncRetry.ico")
        mobNotifyIcon.Text = My.Resources.Language.ServerUnavailableRetrying
        gintState = State.RETRY
        ConfigTimers()
        Application.Run()
    Catch Ex As Exception
        If Not mobNotifyIcon Is Nothing Then
            mobNotifyIcon.Icon = GetEmbeddedIcon("PriveTro.SyncOffline.ico")
        End If
    End Try
End Sub

    Private Sub CreateContextMenu()
        Try
            Dim indxMain As Int32
            mobContextMenu.MenuItems.Add(New MenuItem(My.Resources.Language.SynchronizeNow, New EventHandler(AddressOf BMSSyncNow)))
            mobContextMenu.MenuItems.Add(New MenuItem(My.Resources.Language.AutomaticSynchronization, New EventHandler(AddressOf BMSAutoSync)))
            mobContextMenu.MenuItems.Add("-")
            mobContextMenu.MenuItems.Add(New MenuItem(My.Resources.Language.SearchFavorites, New EventHandler(AddressOf BMSTools_Search)))
            mobContextMenu.MenuItems.Add(New MenuItem(My.Resources.Language.OrganizeFavorites, New EventHandler(AddressOf BMSOrganize)))
            indxMain = mobContextMenu.MenuItems.Add(New MenuItem(My.Resources.Language.Tools, New EventHandler(AddressOf BMSTools)))

            'Sub Menu Items in Tools
            mobContextMenu.MenuItems(indxMain).MenuItems.Add(New MenuItem(My.Resources.Language.RestoreDeletedLinks, New EventHandler(AddressOf BMSTools_Undelete)))
            mobContextMenu.MenuItems(indxMain).MenuItems.Add(New MenuItem(My.Resources.Language.FindDuplicateLinks, New EventHandler(AddressOf BMSTools_Duplicates)))
            mobContextMenu.MenuItems(indxMain).MenuItems.Add(New MenuItem(My.Resources.Language.FindDeadLinks, New EventHandler(AddressOf BMSTools_Deadlinks)))
            mobContextMenu.MenuItems(indxMain).MenuItems.Add(New MenuItem(My.Resources.Language.PriveTroToolbar, New EventHandler(AddressOf BMSTools_Toolbar)))
            mobContextMenu.MenuItems(indxMain).MenuItems.Add("-")
            indxMain = mobContextMenu.MenuItems(indxMain).MenuItems.Add(New MenuItem(My.Resources.Language.BackupBookmarks, New EventHandler(AddressOf BMSTools_Backup)))
            mobContextMenu.MenuItems(indxMain).MenuItems.Add(New MenuItem(My.Resources.Language.RestoreBookmarks, New EventHandler(AddressOf BMSTools_Restore)))

            mobContextMenu.MenuItems.Add("-")
            mobContextMenu.MenuItems.Add(New MenuItem(My.Resources.Language.SynchronizationStatus, New EventHandler(AddressOf BMSStatus)))
            mobContextMenu.MenuItems.Add(New MenuItem(My.Resources.Language.ProgramSettings, New EventHandler(AddressOf BMSSettings)))
            mobContextMenu.MenuItems.Add(New MenuItem(My.Resources.Language.HideNotifyIcon, New EventHandler(AddressOf BMSHideNotifyIcon)))

            If String.Compare(CStr(GetRegistryKey("HideTrayIcon")), "True") <> 0 Then
                mobContextMenu.MenuItems(MenuItems.ExitApplication - 8).Checked = False
            Else
                mobContextMenu.MenuItems(MenuItems.ExitApplication - 8).Checked = True
            End If
            mobContextMenu.MenuItems.Add("-")
            If SubscriptionValid() = False Then
                mobContextMenu.MenuItems.Add(New MenuItem(My.Resources.Language.SubscribeNow, New EventHandler(AddressOf BMSSubscribe)))
            End If
            mobContextMenu.MenuItems.Add(New MenuItem(My.Resources.Language.SocialBookmarks, New EventHandler(AddressOf BMSClusters)))
            mobContextMenu.MenuItems.Add("-")

            mobContextMenu.MenuItems.Add(New MenuItem(My.Resources.Language.AboutPriveTro, New EventHandler(AddressOf BMSAboutBox)))
            mobContextMenu.MenuItems.Add(New MenuItem(My.Resources.Language.Help, New EventHandler(AddressOf BMSHelp)))
            mobContextMenu.MenuItems.Add("-")
            mobContextMenu.MenuItems.Add(New MenuItem(My.Resources.Language.lblExit, New EventHandler(AddressOf ExitApplicationClicked)))
            mobContextMenu.MenuItems(MenuItems.AutoSync).Checked = GetAutoSync()

        Catch Ex As Exception
            Throw Ex
        End Try
    End Sub

    Private Sub mobContextMenu_Popup(ByVal sender As Object, ByVal e As EventArgs) Handles mobContextMenu.Popup
        gblnContextMenuShowing = True
        If gintState <> State.IDLE Then
            mobContextMenu.MenuItems(MenuItems.Tools).MenuItems(SubMenuItems.Backup).Enabled = False
            mobContextMenu.MenuItems(MenuItems.Tools).MenuItems(SubMenuItems.Restore).Enabled = False
        Else
            mobContextMenu.MenuItems(MenuItems.Tools).MenuItems(SubMenuItems.Backup).Enabled = True
            mobContextMenu.MenuItems(MenuItems.Tools).MenuItems(SubMenuItems.Restore).Enabled = True
        End If
    End Sub

    Private Sub BMSAboutBox(ByVal sender As Object, ByVal e As EventArgs)
        Try
            If gblnAboutShowing = False Then
                Dim frm As New frmAbout
                frm.Show()
            End If
        Catch Ex As Exception
            Throw Ex
        End Try
    End Sub

    Private Sub BMSSyncNow(ByVal sender As Object, ByVal e As EventArgs) Handles mobNotifyIcon.DoubleClick
        gstrStatus = My.Resources.Language.SyncNowCommandAccepted
        Try
            If gintState = State.SYNC Then
                mobNotifyIcon.Icon = GetEmbeddedIcon("PriveTro.SyncRotate1.ico")
                mobNotifyIcon.Text = My.Resources.Language.SyncInProgress
            Else
                gintState = State.SYNC
            End If
            ConfigTimers()
        Catch Ex As Exception
        End Try
    End Sub

    Private Sub mobNotifyIcon_Click(ByVal sender As Object, ByVal e As EventArgs)
        Dim intTargetHorizontal, intTargetVertical As Int32
        Try
            If Not mobNotifyIcon.ContextMenu Is Nothing Then
                If gblnContextMenuShowing = False Then
                    If Control.ModifierKeys = Keys.Control Then 'If Control is held then start a search
                        If Not BookTree Is Nothing Then
                            If BookTree.tvPopup.GetNodeCount(True) > 0 Then
                                If gblnInCriticalProcess = False Then
                                    If Not BookTree.tvPopup Is Nothing Then
                                        BookTree.ShowPopup()
                                    End If
                                Else
                                    ShowNotice(My.Resources.Language.PriveTroProcessingBookmarks, 8)
                                End If
                            Else
                                OpenDocument(GetServerURI() & "bms/searchbm.php")
                            End If
                        End If
                    Else
                        If gblnInCriticalProcess = False Then
                            intTargetHorizontal = Cursor.Position.X - 3
                            intTargetVertical = Cursor.Position.Y - 28
                            If intTargetHorizontal < 0 Then intTargetHorizontal = 0
                            If intTargetVertical < 0 Then intTargetVertical = 0
                            If Not PopupControl Is Nothing Then
                                mobNotifyIcon.ContextMenu = PopupMenu

                                'Force Icon to Refresh and display this menu
                                Try
                                    mobNotifyIcon.GetType().InvokeMember("ShowContextMenu", System.Reflection.BindingFlags.Instance Or System.Reflection.BindingFlags.InvokeMethod Or System.Reflection.BindingFlags.NonPublic, Nothing, mobNotifyIcon, Nothing)
                                Catch MissingEx As MissingMethodException
                                    'Mono's NotifyIcon has no ShowContextMenu: show the menu at the cursor from the icon's window, as
                                    'Mono shows the tray menu, and only with the cursor on the icon: the mouse-up of a click that
                                    'closed a menu elsewhere comes to the icon too. The menu waits for the double-click time, as an
                                    'open menu would take the second click of a double-click; that click's mouse-up shows none
                                    Dim objIconWindow As Control = CType(mobNotifyIcon.GetType().InvokeMember("window", System.Reflection.BindingFlags.Instance Or System.Reflection.BindingFlags.GetField Or System.Reflection.BindingFlags.NonPublic, Nothing, mobNotifyIcon, Nothing), Control)
                                    Dim ptCursor As Point = objIconWindow.PointToClient(Cursor.Position)
                                    If objIconWindow.ClientRectangle.Contains(ptCursor) Then
                                        If mobMenuDelay Is Nothing Then
                                            mobMenuDelay = New System.Windows.Forms.Timer With {.Interval = SystemInformation.DoubleClickTime, .Enabled = True}
                                            AddHandler mobMenuDelay.Tick, Sub()
                                                                              mobMenuDelay.Dispose()
                                                                              mobMenuDelay = Nothing
                                                                              PopupMenu.Show(objIconWindow, ptCursor)
                                                                          End Sub
                                        Else
                                            mobMenuDelay.Dispose()
                                            mobMenuDelay = Nothing
                                        End If
                                    End If
                                End Try
                            End If
                        End If
                    End If
                Else
                    gblnContextMenuShowing = False
                    mobNotifyIcon.ContextMenuStrip = mobContextMenu2
                End If
            End If
        Catch Ex As Exception
            Throw Ex
        End Try
    End Sub

    Private Sub BMSAutoSync(ByVal sender As Object, ByVal e As EventArgs)
        Try
            If mobContextMenu.MenuItems(MenuItems.AutoSync).Checked Then
                mobContextMenu.MenuItems(MenuItems.AutoSync).Checked = False
                SetAutoSync(CheckState.Unchecked)
                gblnAutoSyncSelected = False
                MsgBox(My.Resources.Language.AutomaticSynchronizationDisabled, MsgBoxStyle.OkOnly, My.Resources.Language.AutomaticSynchronization)
            Else
                mobContextMenu.MenuItems(MenuItems.AutoSync).Checked = True
                gblnAutoSyncSelected = True
                SetAutoSync(CheckState.Checked)
                MsgBox(My.Resources.Language.AutomaticSynchronizationEnabled, MsgBoxStyle.OkOnly, My.Resources.Language.AutomaticSynchronization)
            End If
        Catch Ex As Exception
            Throw Ex
        End Try
    End Sub

    Private Sub OpenApplication(ByVal myFavoritesPath As String)
        Process.Start("IExplore.exe")
        Process.Start(myFavoritesPath)
    End Sub

    Private Declare Function DoOrganizeFavDlg Lib "shdocvw" (ByVal hWnd As IntPtr, ByVal lpszRootFolder As String) As Integer
    Private Declare Function DoAddToFavDlg Lib "shdocvw" (ByVal hWnd As IntPtr, ByVal szPath As String, ByVal nSizeOfPath As Integer, ByVal szTitle As String, ByVal nSizeOfTitle As Integer, ByVal pidl As IntPtr) As Integer
    Public Declare Function SetFocus Lib "user32" (ByVal hwnd As IntPtr) As IntPtr

    Private Sub BMSOrganize(ByVal sender As Object, ByVal e As EventArgs)
        Try
            DoOrganizeFavDlg(IntPtr.Zero, Environment.GetFolderPath(Environment.SpecialFolder.Favorites))
        Catch Ex As Exception
            Throw Ex
        End Try
    End Sub

    Private Sub BMSStatus(ByVal sender As Object, ByVal e As EventArgs)
        Try
            frmStatus.Show()
            frmStatus.BringToFront()
        Catch Ex As Exception
            Throw Ex
        End Try
    End Sub

    Private Sub BMSSettings(ByVal sender As Object, ByVal e As EventArgs)
        Try
            If gblnSettingsShowing = False Then
                Dim frm As New frmSettings
                frm.Show()
            End If
        Catch Ex As Exception
            Throw Ex
        End Try
    End Sub

    Private Sub BMSTools(ByVal sender As Object, ByVal e As EventArgs)

    End Sub

    Private Sub mobNotifyIcon_MouseDown(ByVal sender As Object, ByVal e As MouseEventArgs) Handles mobNotifyIcon.MouseDown
        Try
            If e.Button = MouseButtons.Right Then
                mobNotifyIcon.ContextMenu = mobContextMenu
            ElseIf e.Button = MouseButtons.Left Then
                mobNotifyIcon.ContextMenu = PopupMenu
                frmStartup.PopupControl.Focus()
            End If
        Catch Ex As Exception
        End Try
    End Sub

    Private Sub ExitApplicationClicked(ByVal sender As Object, ByVal e As EventArgs)
        Try
            If gblnInCriticalProcess = False Then
                If MsgBox(My.Resources.Language.YourBookmarksWillNoLongerBe & vbCrLf & My.Resources.Language.AreYouSure, MsgBoxStyle.OkCancel Or MsgBoxStyle.SystemModal, My.Resources.Language.ExitPriveTro) = MsgBoxResult.Ok Then
                    gstrStatus = My.Resources.Language.NormalShutdownInProgress
                    mobNotifyIcon.Icon = GetEmbeddedIcon("PriveTro.SyncStale.ico")
                    gintState = State.TERMINATE
                    ConfigTimers()
                End If
            Else
                ShowNotice(My.Resources.Language.ToSafeguardYourBookmarks, 12, AddTrailing(GetRegistryKey("Root"), "/"c) & "help/faq.html#appclosing")
            End If
        Catch Ex As Exception
            Throw Ex
        End Try
    End Sub


    Public Sub BMSTools_Search(ByVal sender As Object, ByVal e As EventArgs)
        Try
            If Not BookTree Is Nothing Then
                If BookTree.tvPopup.GetNodeCount(True) > 0 Then
                    If gintState = State.IDLE Or gintState = State.SYNC Then
                        If Not BookTree.tvPopup Is Nothing Then
                            BookTree.ShowPopup()
                        End If
                    Else
                        ShowNotice(My.Resources.Language.PriveTroProcessingBookmarks, 8)
                    End If
                Else
                    OpenDocument(GetServerURI() & "bms/searchbm.php")
                End If
            End If
        Catch Ex As Exception
            Throw Ex
        End Try
    End Sub

    Private Sub BMSTools_Undelete(ByVal sender As Object, ByVal e As EventArgs)
        Try
            OpenDocument(GetServerURI() & "bms/undelete.php")
        Catch Ex As Exception
            Throw Ex
        End Try
    End Sub

    Private Sub BMSTools_Duplicates(ByVal sender As Object, ByVal e As EventArgs)
        Try
            OpenDocument(GetServerURI() & "bms/duplicate.php")
        Catch Ex As Exception
            Throw Ex
        End Try
    End Sub

    Private Sub BMSTools_Deadlinks(ByVal sender As Object, ByVal e As EventArgs)
        Try
            OpenDocument(GetServerURI() & "bms/deadlink.php")
        Catch Ex As Exception
            Throw Ex
        End Try
    End Sub

    Private Sub BMSTools_Toolbar(ByVal sender As Object, ByVal e As EventArgs)
        Try
            OpenDocument(GetServerURI() & "toolbar/index.php")
        Catch Ex As Exception
            Throw Ex
        End Try
    End Sub

    Private Sub BMSTools_AutoBackup()
        Try
            Dim intPos As Int32
            Dim objFile As System.IO.StreamWriter
            Dim stkCategory As New Stack ' As BMSBookmark

            Try
                Dim strRootFolder As String = Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) & "\PriveTro\Backups"
                Dim strFileName As String = strRootFolder & AddLeading("bookmarks-" & Now.Year.ToString & "-" & Now.Month.ToString & "-" & Now.Day.ToString & ".html", "\"c)
                Dim strHeaderString As String
                'Does the backup folder exist
                If Directory.Exists(strRootFolder) = False Then
                    Directory.CreateDirectory(strRootFolder)
                End If

                If strFileName = "" Then Exit Sub

                'Does the backup file exists - exit if so
                If File.Exists(strFileName) = True Then
                    Exit Sub
                Else
                    objFile = IO.File.CreateText(strFileName)
                End If

                'Create HTML Master Heading
                objFile.WriteLine("<!DOCTYPE NETSCAPE-Bookmark-file-1>")

                strHeaderString = "<!-- This file was automatically generated by PriveTro." & vbCrLf & _
                                  "     It will be read and overwritten." & vbCrLf & _
                                  "     DO NOT EDIT! -->"

                objFile.WriteLine(strHeaderString)
                objFile.WriteLine("<META HTTP-EQUIV=""Content-Type"" CONTENT=""text/html; charset=UTF-8"">")
                objFile.WriteLine("<TITLE>PriveTro Bookmarks</TITLE>")
                objFile.WriteLine("<H1 LAST_MODIFIED=""" & Now.Ticks.ToString & """>PriveTro Bookmarks</H1>" & vbCrLf)

                intPos = BookTree.tvPopup.GetNodeCount(False) 'Gets the total of the first master level in TreeView
                If intPos > 0 Then
                    Dim objBookmark As New BMSBookmark
                    Dim sortedBookmark As New SortedList
                    Call Persist.WriteBackupHTML(BookTree.tvPopup.Nodes, objFile)
                End If
                If Not objFile Is Nothing Then
                    objFile.Close()
                    objFile.Dispose()
                End If

            Catch Ex As Exception
                MsgBox(My.Resources.Language.ProblemCreatingBackupFile, MsgBoxStyle.Exclamation, "PriveTro")
            Finally
                If Not objFile Is Nothing Then objFile.Close()
            End Try

        Catch Ex As Exception
            Throw Ex
        End Try
    End Sub

    Private Sub BMSTools_Backup(ByVal sender As Object, ByVal e As EventArgs)
        Try
            Dim intPos As Int32
            Dim objFile As System.IO.StreamWriter
            Dim stkCategory As New Stack ' As BMSBookmark
            Dim strFileName As String
            Dim fsdBackup As New SaveFileDialog

            'Prompt for Filename

            fsdBackup.InitialDirectory = Environment.CurrentDirectory
            fsdBackup.Filter = "PriveTro files (*.html)|*.html|All files (*.*)|*.*"
            fsdBackup.FilterIndex = 1
            fsdBackup.RestoreDirectory = True
            fsdBackup.FileName = "PriveTro.html"
            Try
                If fsdBackup.ShowDialog() = DialogResult.OK Then
                    strFileName = fsdBackup.FileName
                    Dim strHeaderString As String
                    If strFileName = "" Then Exit Sub

                    If File.Exists(strFileName) Then
                        File.Copy(strFileName, strFileName & ".bms.bak", True)
                    End If

                    objFile = IO.File.CreateText(strFileName & ".bms.tmp")
                    'Create HTML Master Heading
                    objFile.WriteLine("<!DOCTYPE NETSCAPE-Bookmark-file-1>")

                    strHeaderString = "<!-- This file was automatically generated by PriveTro." & vbCrLf & _
                                      "     It will be read and overwritten." & vbCrLf & _
                                      "     DO NOT EDIT! -->"

                    objFile.WriteLine(strHeaderString)
                    objFile.WriteLine("<META HTTP-EQUIV=""Content-Type"" CONTENT=""text/html; charset=UTF-8"">")
                    objFile.WriteLine("<TITLE>PriveTro Bookmarks</TITLE>")
                    objFile.WriteLine("<H1 LAST_MODIFIED=""" & Now.Ticks.ToString & """>PriveTro Bookmarks</H1>" & vbCrLf)

                    intPos = BookTree.tvPopup.GetNodeCount(False) 'Gets the total of the first master level in TreeView
                    If intPos > 0 Then
                        Dim objBookmark As New BMSBookmark
                        Dim sortedBookmark As New SortedList
                        Call Persist.WriteBackupHTML(BookTree.tvPopup.Nodes, objFile)
                    End If
                    If Not objFile Is Nothing Then
                        objFile.Close()
                        objFile = Nothing
                    End If
                    File.Copy(strFileName & ".bms.tmp", strFileName, True)
                    File.Delete(strFileName & ".bms.tmp")
                    MsgBox(My.Resources.Language.BackupFileSuccessful, MsgBoxStyle.Information, "PriveTro")
                End If
            Catch Ex As Exception
                If Not objFile Is Nothing Then objFile.Close()
                MsgBox(My.Resources.Language.ProblemCreatingBackupFile, MsgBoxStyle.Exclamation, "PriveTro")
            End Try

        Catch Ex As Exception
            Throw Ex
        End Try
    End Sub

    Private Sub BMSTools_Restore(ByVal sender As Object, ByVal e As EventArgs)
        Dim strFileName As String
        Dim fsdRestore As New OpenFileDialog
        Dim resResponse As MsgBoxResult

        fsdRestore.InitialDirectory = Environment.CurrentDirectory
        fsdRestore.Filter = "PriveTro files (*.html)|*.html|All files (*.*)|*.*"
        fsdRestore.FilterIndex = 1
        fsdRestore.RestoreDirectory = True
        fsdRestore.FileName = "PriveTro.html"

        Try
            Dim myMessage As String = My.Resources.Language.bmsTools_RestoreMsg_Line1 & vbCrLf & _
            My.Resources.Language.bmsTools_RestoreMsg_Line2 & vbCrLf & _
            My.Resources.Language.bmsTools_RestoreMsg_Line3 & vbCrLf & vbCrLf & _
            My.Resources.Language.bmsTools_RestoreMsg_Line4 & vbCrLf & _
            My.Resources.Language.bmsTools_RestoreMsg_Line5 & vbCrLf & vbCrLf & _
            My.Resources.Language.bmsTools_RestoreMsg_AreYouSure

            resResponse = MsgBox(myMessage, MsgBoxStyle.YesNoCancel Or MsgBoxStyle.Exclamation, My.Resources.Language.bmsTools_RestoreMsg_DataOverWritten)
            If resResponse <> MsgBoxResult.Yes Then
                Exit Sub
            End If

            If fsdRestore.ShowDialog() = DialogResult.OK Then
                strFileName = fsdRestore.FileName
                If strFileName = "" Then
                    Exit Sub
                End If
                gstrStatus = My.Resources.Language.RestoringBookmarksFromBackup

                If File.Exists(strFileName) Then
                    'Synchronizer only responds if state is = IDLE
                    'Because we are essentially bypassing the state machine, the sync comand should be fine.

                    Synchronizer.StopFSWatchers()
                    mobNotifyIcon.Text = My.Resources.Language.RestoringFromBackupFile
                    If CType(GetRegistryKey("EnableSSL"), Boolean) Then
                        mobNotifyIcon.Icon = GetEmbeddedIcon("PriveTro.SyncDownloadSSL.ico")
                    Else
                        mobNotifyIcon.Icon = GetEmbeddedIcon("PriveTro.SyncDownload.ico")
                    End If
                    Call Persist.RestoreBackupHTML(strFileName)

                    'Start with an empty server - only sets with backup bookmarks
                    mobServerBookmarks.Clear()

                    'Perform Synchronization of Backup bookmarks with empty server
                    Synchronizer.FlushAddDelete()
                    mobNotifyIcon.Text = My.Resources.Language.RestoringServerBookmarks
                    If CType(GetRegistryKey("EnableSSL"), Boolean) Then
                        mobNotifyIcon.Icon = GetEmbeddedIcon("PriveTro.SyncUploadSSL.ico")
                    Else
                        mobNotifyIcon.Icon = GetEmbeddedIcon("PriveTro.SyncUpload.ico")
                    End If
                    Synchronizer.DiffBookmarks(TokenState.SERVERSTALE)
                    Server.PostBookmarksToServer(True)

                    'Now Write the Backup Bookmarks to the Browsers
                    mobNotifyIcon.Text = My.Resources.Language.UpdatingBrowsers
                    gstrStatus = My.Resources.Language.WritingRestoredBookmarks
                    If CType(GetRegistryKey("EnableSSL"), Boolean) Then
                        mobNotifyIcon.Icon = GetEmbeddedIcon("PriveTro.SyncDownloadSSL.ico")
                    Else
                        mobNotifyIcon.Icon = GetEmbeddedIcon("PriveTro.SyncDownload.ico")
                    End If
                    'Reload the PopupTree first: the browsers are written from it
                    mobNotifyIcon.Text = My.Resources.Language.RefreshingPopupMenus
                    Call LoadPopups()
                    Synchronizer.WriteBookmarks()

                    gintState = State.IDLE
                    gblnSyncCurrent = True

                    'We are in sync so update SeqNo
                    SetSequenceNumber(gintToken + 1)

                    gstrStatus = Now.ToString
                    gdtLastSync = Now
                    SetRegistryKey("LastSynced", Now.ToUniversalTime.ToString)
                    ShowNotice(My.Resources.Language.YourBookmarksHaveBeenRestored, 8)

                    mobNotifyIcon.Icon = GetEmbeddedIcon("PriveTro.SyncIT.ico")
                    mobNotifyIcon.Text = gstrStatus
                    If String.Compare(CStr(GetRegistryKey("HideTrayIcon")), "True") <> 0 Then
                        mobNotifyIcon.Visible = True
                    End If
                    Synchronizer.StartFSWatchers()

                    ConfigTimers()
                End If
            Else
                ShowNotice(My.Resources.Language.YouMustSelectAValidFile, 8)
            End If
        Catch Ex As InvalidCastException
            'Ignore error
        Catch Ex As Exception
            Throw Ex
        End Try

    End Sub

    Private Sub BMSSubscribe(ByVal sender As Object, ByVal e As EventArgs)
        Try
            OpenDocument(GetServerURI() & "common/presales.php")
        Catch Ex As Exception
            Throw Ex
        End Try
    End Sub


    Private Sub BMSTellafriend(ByVal sender As Object, ByVal e As EventArgs)
        Try
            OpenDocument(GetServerURI() & "common/refer.php")
        Catch Ex As Exception
            Throw Ex
        End Try
    End Sub

    Private Sub BMSHideNotifyIcon(ByVal sender As Object, ByVal e As EventArgs)
        Try
            If String.Compare(CStr(GetRegistryKey("HideTrayIcon")), "True") <> 0 Then
                SetRegistryKey("HideTrayIcon", "True")
                mobNotifyIcon.Visible = False
                mobContextMenu.MenuItems(MenuItems.ExitApplication - 8).Checked = True
                MsgBox("Press SHIFT-CTRL-B to popup the bookmark search pane and unhide the tray icon.", MsgBoxStyle.OkOnly, "Hide Tray Icon")
            Else
                SetRegistryKey("HideTrayIcon", "False")
                mobNotifyIcon.Visible = True
                mobContextMenu.MenuItems(MenuItems.ExitApplication - 8).Checked = False
            End If
        Catch Ex As Exception
            Throw Ex
        End Try
    End Sub

    Private Sub BMSClusters(ByVal sender As Object, ByVal e As EventArgs)
        Try
            OpenDocument(GetServerURI() & "search/index.php")
        Catch Ex As Exception
            Throw Ex
        End Try
    End Sub


    Private Sub BMSHelp(ByVal sender As Object, ByVal e As EventArgs)
        Try
            OpenDocument(GetServerURI() & "help/reference.html")
        Catch Ex As Exception
            Throw Ex
        End Try
    End Sub

    Private Sub ShowNotice_Raised(ByVal Message As String) Handles Synchronizer.ShowNotice
        Try
            Dim objNotice As New BMSNotification
            objNotice.Message = Message
            objNotice.ShowNotice()
            gintState = State.SYNC
        Catch Ex As Exception
            Throw Ex
        End Try
    End Sub

    Private Sub Wizard_CancelSelected() Handles Wizard.CancelSelected
        If gintState <> State.TERMINATE Then
            mobNotifyIcon.Icon = GetEmbeddedIcon("PriveTro.SyncIT.ico")
            If String.Compare(CStr(GetRegistryKey("HideTrayIcon")), "True") <> 0 Then
                mobNotifyIcon.Visible = True
            End If
            Synchronizer.StartFSWatchers()
            gintState = State.IDLE
            ConfigTimers()
        End If
    End Sub

    Friend Sub ShowNotice(ByVal Message As String, ByVal DisplayTime As Int32, Optional ByVal URL As String = "http://www.norvovik.com", Optional Title As String = "")
        Try
            If Title = "" Then Title = My.Resources.Language.PriveTroNotice
            Dim objNotice As New BMSNotification
            objNotice.Message = Message
            objNotice.DisplayTime = DisplayTime
            objNotice.URL = URL
            objNotice.Title = Title
            objNotice.ShowNotice()
        Catch Ex As Exception
            Throw Ex
        End Try
    End Sub

    Public Sub ExitApplication()
        Try
            If Not mobTimer Is Nothing Then
                'Terminate Timer
                mobTimer.Stop()
                mobTimer.Dispose()
            End If

            'Kill any open forms 
            If Not Wizard Is Nothing Then
                Wizard = Nothing
            End If

            If Not frmStatus Is Nothing Then
                frmStatus.Dispose()
                frmStatus = Nothing
            End If

            If Not frmReady Is Nothing Then
                frmReady = Nothing
            End If
            If Not frmLogin Is Nothing Then
                frmLogin = Nothing
            End If
            If Not frmIntro Is Nothing Then
                frmIntro = Nothing
            End If
            If Not frmConnect Is Nothing Then
                frmConnect = Nothing
            End If

            If Not frmSettings Is Nothing Then
                frmSettings = Nothing
            End If
            If Not mobBookmarks Is Nothing Then
                mobBookmarks = Nothing
            End If

            If Not mobAddBookmarks Is Nothing Then
                mobAddBookmarks = Nothing
            End If

            If Not mobDeleteBookmarks Is Nothing Then
                mobDeleteBookmarks = Nothing
            End If

            If Not mobServerBookmarks Is Nothing Then
                mobServerBookmarks = Nothing
            End If

            If Not mobMasterCopy Is Nothing Then
                mobMasterCopy = Nothing
            End If

            If Not mobServerSubscriptions Is Nothing Then
                mobServerSubscriptions = Nothing
            End If

            If Not mobIllegalAddBookmarks Is Nothing Then
                mobIllegalAddBookmarks = Nothing
            End If
            If Not mobIllegalDeleteBookmarks Is Nothing Then
                mobIllegalDeleteBookmarks = Nothing
            End If
            If Not mobExcludedBookmarks Is Nothing Then
                mobExcludedBookmarks = Nothing
            End If

            If Not BookTree Is Nothing Then
                BookTree.Dispose()
                BookTree = Nothing
            End If

            If Not PopupMenu Is Nothing Then
                PopupMenu = Nothing
            End If

            If Not mobContextMenu Is Nothing Then
                mobContextMenu = Nothing
            End If

            If Not Wizard Is Nothing Then
                Wizard = Nothing
            End If

            If Not mobTimer Is Nothing Then
                mobTimer = Nothing
            End If

            'Clean up all instantiated classes
            If Not mobIEBrowser Is Nothing Then
                mobIEBrowser = Nothing
            End If
            If Not mobFFBrowser Is Nothing Then
                mobFFBrowser = Nothing
            End If
            If Not mobNSBrowser Is Nothing Then
                mobNSBrowser = Nothing
            End If
            If Not mobMZBrowser Is Nothing Then
                mobMZBrowser = Nothing
            End If
            If Not mobOPBrowser Is Nothing Then
                mobOPBrowser = Nothing
            End If
            If Not Synchronizer Is Nothing Then
                Synchronizer = Nothing
            End If
            If Not ControlFile Is Nothing Then
                ControlFile = Nothing
            End If
            If Not Server Is Nothing Then
                Server = Nothing
            End If
            If Not Synchronizer Is Nothing Then
                Synchronizer = Nothing
            End If

            If Not frmStartup Is Nothing Then
                frmStartup = Nothing
            End If

            If Not PopupMenu Is Nothing Then
                PopupMenu = Nothing
            End If

            If Not mobNotifyIcon Is Nothing Then
                mobNotifyIcon.Visible = False
                mobNotifyIcon.Dispose()
            End If
            UnhookKeyboard()

        Catch Ex As Exception
            LogIT(Ex.ToString, EventLogEntryType.Error)
        Finally
            Application.Exit()
        End Try
    End Sub

    Friend Sub ConfigTimers()
        Try
            Static intSyncCounter As Int32
            Dim lngIdleTime As Int64
            Dim lngRetryTime As Int64
            Dim lngSyncTime As Int64
            Dim lngUserIdleTime As Int64

            Dim rgkRegKey As RegistryKey = Registry.CurrentUser.OpenSubKey("Software\NorvoVik\PriveTro", True)
            If rgkRegKey Is Nothing Then
                rgkRegKey = Registry.CurrentUser.CreateSubKey("Software\NorvoVik\PriveTro")
            End If

            lngIdleTime = CLng(rgkRegKey.GetValue("IdleTime", 60 * 60000))
            lngRetryTime = CLng(rgkRegKey.GetValue("RetryTime", 2 * 60000))
            lngSyncTime = CLng(rgkRegKey.GetValue("SyncTime", 10000))
            lngUserIdleTime = CLng(rgkRegKey.GetValue("UIdleTime", 60 * 60000))
            rgkRegKey.Close()

            'The new minimum 1-20-05 should be at least 20min = 1200000 milliseconds
            'If a number is less, default to 1200000
            If lngUserIdleTime < 1200000 Then
                SetRegistryKey("UIdleTime", 1200000)
                lngUserIdleTime = 1200000
            End If

            Select Case gintState
                Case State.START 'Startup
                    mobTimer.Interval = 1000 * 30 'Half Minute
                    mobTimer.Enabled = True
                Case State.RETRY 'No connection, try again in 2 minutes
                    If intSyncCounter >= 10 Then
                        mobTimer.Interval = lngRetryTime
                    Else
                        mobTimer.Interval = 1000 * 6
                        intSyncCounter = intSyncCounter + 1
                    End If
                    mobTimer.Enabled = True
                Case State.IDLE 'Normal Operation
                    If SubscriptionValid() Then
                        If lngUserIdleTime >= 1200000 Then
                            mobTimer.Interval = lngUserIdleTime
                            glngAutoSyncInterval = lngUserIdleTime
                        Else
                            mobTimer.Interval = lngIdleTime
                            glngAutoSyncInterval = lngIdleTime
                        End If
                    Else
                        mobTimer.Interval = lngIdleTime
                        glngAutoSyncInterval = lngIdleTime
                    End If
                    mobTimer.Enabled = True
                    gintSyncTriggeredBy = 0
                    mobNotifyIcon.Icon = GetEmbeddedIcon("PriveTro.SyncIT.ico")
                    intSyncCounter = 0
                Case State.SYNCW
                    mobTimer.Interval = lngSyncTime
                    mobTimer.Enabled = True
                Case State.SYNC 'Sync mode requested from server
                    Dim intLoop As Int32
                    If mobBookmarks.Count > 0 Then
                        intLoop = CInt(mobBookmarks.Count * 0.7)
                    Else
                        intLoop = 3000
                    End If
                    If intLoop < 1000 Then
                        intLoop = 1000
                    Else
                        If intLoop > 8000 Then
                            intLoop = 8000
                        End If
                    End If
                    mobTimer.Interval = intLoop
                    mobTimer.Enabled = True
                Case State.TERMINATE
                    mobTimer.Interval = 750
                    mobTimer.Enabled = True
                Case State.WAIT
                    mobTimer.Interval = 5000
                    mobTimer.Enabled = True
                Case State.LOGIN
                    mobTimer.Interval = 3000
                    mobTimer.Enabled = True
                Case State.CFG
                    mobTimer.Interval = 1000
                    mobTimer.Enabled = True
                Case State.INIT
                    If String.Compare(CStr(GetRegistryKey("EnableSSL")), "True") = 0 Then
                        mobNotifyIcon.Icon = GetEmbeddedIcon("PriveTro.SyncDownloadSSL.ico")
                    Else
                        mobNotifyIcon.Icon = GetEmbeddedIcon("PriveTro.SyncDownload.ico")
                    End If
                    mobTimer.Interval = 1000
                    mobTimer.Enabled = True
                Case Else
                    mobTimer.Interval = 1000
                    mobTimer.Enabled = True
            End Select

            'Set Working Memory - Max avail
            SetWorkingMemory(glngMaxMemory, glngMinMemory)

        Catch Ex As Exception
            Throw Ex
        End Try
    End Sub

    Friend Sub SetUICulture(ByVal culture As String)
        Try
            Thread.CurrentThread.CurrentUICulture = New CultureInfo(culture)
        Catch
            LogIT("Locale '" & culture & "' isn't supported", EventLogEntryType.Error)
        End Try
    End Sub

    Private Sub SetUpTimers()
        Try
            mobTimer = New System.Timers.Timer
            With mobTimer
                .AutoReset = True
                .Interval = 1000
                'Ticks run on the UI thread: the icon and the forms they change live there
                .SynchronizingObject = PopupControl
            End With
        Catch Ex As Exception
            Throw Ex
        End Try
    End Sub

    Private Function AlreadyRunning() As Boolean
        Dim arrProcess As Process() = Process.GetProcessesByName(Process.GetCurrentProcess().ProcessName)
        If arrProcess.GetUpperBound(0) > 0 Then
            Return True
        Else
            Return False
        End If
    End Function
    Private Sub mobNotifyIcon_MouseUp(ByVal sender As Object, ByVal e As MouseEventArgs) Handles mobNotifyIcon.MouseUp
        Try
            mobNotifyIcon_Click(sender, e)
        Catch Ex As Exception
            'Ignore
        End Try
    End Sub

    Private Function Check4Updates() As Boolean
        Dim arrInstallPath As System.Array
        Dim arrCurrVersion As System.Array
        Dim chkIgnore As System.Windows.Forms.CheckState
        Dim strSetupFile As String
        Dim strServerRoot As String = DeleteTrailing(GetRegistryValue("Software\NorvoVik\PriveTro", "Root"), "/"c)
        Dim strVersion As String = GetRegistryValue("Software\NorvoVik\PriveTro", "UpdateVersion")
        Dim strInstallPath As String = GetRegistryValue("Software\NorvoVik\PriveTro", "UpdatePath")
        Dim dblServerVer As Double
        chkIgnore = GetCheckState("UpdateIgnore")
        arrInstallPath = strInstallPath.Split(New Char() {CChar("/")})
        arrCurrVersion = strVersion.Split(New Char() {CChar(".")})
        If arrCurrVersion.Length < 5 Then
            Exit Function
        Else
            dblServerVer = arrCurrVersion(arrCurrVersion.Length - 2) + (arrCurrVersion(arrCurrVersion.Length - 1) / 10)
        End If
        strSetupFile = Application.StartupPath & "/" & arrInstallPath(arrInstallPath.Length - 1)
        If (strInstallPath <> "") And (((arrCurrVersion(0) > gintAppMajor) Or (arrCurrVersion(1) > gintAppMinor) Or (arrCurrVersion(2) > gintAppRevision) Or (dblServerVer > gintAppBuild))) And Not chkIgnore = CheckState.Checked Then
            Call frmUpdate.ShowDialog()
            If gblnUpdateRequested Then
                If System.IO.File.Exists(strSetupFile) Then
                    Call SetRegistryKey("UpdateInProgress", "True")
                    Dim psiSetup As New ProcessStartInfo(strSetupFile, "/SILENT /NOCANCEL /NORESTART /LANG=" & Left(CType(GetRegistryKey("Language"), String), 2))
                    psiSetup.WindowStyle = ProcessWindowStyle.Minimized
                    Try
                        Process.Start(psiSetup)
                        Return True
                    Catch Ex As System.ComponentModel.Win32Exception
                        'A setup this system cannot start (a Windows setup on Linux): the program starts as it is
                    End Try
                End If
            Else
                Return False
            End If
        Else
            'We have just installed an upgrade - remove install files
            If String.Compare(CStr(GetRegistryValue("Software\NorvoVik\PriveTro", "UpdateInProgress")), "True") = 0 Then
                RegistryDeleteKey("UpdateInProgress")
                RegistryDeleteKey("UpdatePath")
                RegistryDeleteKey("UpdateVersion")
                Try
                    If System.IO.File.Exists(strSetupFile) Then
                        System.IO.File.Delete(strSetupFile)
                        Return False
                    End If
                Catch Ex As Exception
                    'May not have permissions to delete or file already gone
                End Try
                Return False
            Else
                Return False
            End If
        End If

        Return False
    End Function
End Module
