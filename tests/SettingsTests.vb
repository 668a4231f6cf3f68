Imports System.Reflection
Imports System.Threading
Imports Microsoft.Win32
Imports PriveTro
Imports PriveTro.My.Resources

''' <summary>
''' Settings, proxy, status, about, update, web pages, tray icon and error reports, each reached
''' from the tray menu or its form of the running, logged-in program.
''' </summary>
Partial Public Class ProgramTests

    <Fact>
    Public Sub Step20_SettingsKeepOneBrowserAndLocateItsBookmarks()
        Dim frm As frmSettings = OpenSettings()
        ' Without Opera's key in HKLM the browser check turns Opera off, and Firefox is the last browser
        Registry.LocalMachine.DeleteSubKeyTree("SOFTWARE\Opera Software")
        Dim refused As Func(Of Boolean) = Answer("Browser Select Error")
        OnUI(Sub() frm.ckbFirefox.Checked = False)
        Assert.True(refused())
        ' The same check also stores Opera as off.
        Assert.Equal("False", CStr(GetRegistryKey("SyncOpera")))
        ' The key and the flag are put back so that the next case starts with both browsers
        ' available.
        Registry.LocalMachine.CreateSubKey("SOFTWARE\Opera Software")
        SetRegistryKey("SyncOpera", "True")

        OnUI(Sub() frm.ckbFirefox.Checked = False)
        ' With Firefox off, unchecking Opera is refused in the same way, and the box stays
        ' checked.
        refused = Answer("Browser Select Error")
        OnUI(Sub() frm.ckbOpera.Checked = False)
        Assert.True(refused())
        Assert.True(frm.ckbOpera.Checked)
        Assert.Equal("False", CStr(GetRegistryKey("SyncFirefox")))
        Assert.Equal("True", CStr(GetRegistryKey("SyncOpera")))

        OnUI(Sub() frm.ckbFirefox.Checked = True)
        ' The open dialog gets the Firefox file, and its folder, Folder\ff, is what ends up stored
        ' as FirefoxDir.
        AnswerNextDialog("Open", W.FirefoxFile)
        OnUI(Sub() Raise(frm.pbViewFF, "OnClick", EventArgs.Empty))
        CloseSettings(frm)
        Assert.Equal(Path.Combine(W.Folder, "ff"), CStr(GetRegistryKey("FirefoxDir")))
        ' After closing, both browsers are synced again.
        Assert.True(garrSyncBrowser(BrowserType.Firefox) And garrSyncBrowser(BrowserType.Opera))
    End Sub

    <Fact>
    Public Sub Step21_SettingsProxyCustomServerAndTestConnection()
        ' Port 0 lets the system pick a free port. Stopping the listener leaves an address where
        ' nothing listens, so any connection to it fails.
        Dim objListener As New Net.Sockets.TcpListener(Net.IPAddress.Loopback, 0)
        objListener.Start()
        Dim strClosed As String = "127.0.0.1:" & CType(objListener.LocalEndpoint, Net.IPEndPoint).Port & "/www"
        objListener.Stop()
        Dim frm As frmSettings = OpenSettings()
        OnUI(Sub()
                 frm.tctlSettings.SelectedTab = frm.tabConnection
                 frm.cboProxySettings.SelectedIndex = 1
                 frm.txtbAddress.Text = "127.0.0.1"
                 frm.txtbPort.Text = "3128"
             End Sub)
        SetCustomServer(frm, "lan")
        Assert.Equal("http://lan", CStr(GetRegistryKey("Root")))
        SetCustomServer(frm, strClosed)
        ' With a custom address typed, the server list is disabled.
        Assert.False(frm.cboServer.Enabled)
        Assert.Equal("http://" & strClosed, CStr(GetRegistryKey("Root")))
        Assert.Equal({"1", "1", "127.0.0.1", "3128"}, {"ProxySettings", "ProxyEnable", "HTTPProxy", "HTTPProxyPort"}.Select(Function(k) CStr(GetRegistryKey(k))))
        ' The system (IE) proxy without a port, then one for each protocol
        Dim objIE As RegistryKey = Registry.CurrentUser.CreateSubKey("Software\Microsoft\Windows\CurrentVersion\Internet Settings")
        Dim arrKeys() As String = {"HTTPProxy", "HTTPProxyPort", "SSLProxy", "SSLProxyPort", "FTPProxy", "FTPProxyPort"}
        ' A ProxyServer value with no port makes choice 3 copy the host to all three protocols
        ' with port 80.
        objIE.SetValue("ProxyServer", "127.0.0.1")
        OnUI(Sub() frm.cboProxySettings.SelectedIndex = 3)
        Assert.Equal({"127.0.0.1", "80", "127.0.0.1", "80", "127.0.0.1", "80"}, arrKeys.Select(Function(k) CStr(GetRegistryKey(k))))
        objIE.SetValue("ProxyServer", "https=127.0.0.2:3129;http=127.0.0.1:3128")
        OnUI(Sub()
                 ' Going to 0 and back to 3 makes the form read the changed ProxyServer value
                 ' again.
                 frm.cboProxySettings.SelectedIndex = 0
                 frm.cboProxySettings.SelectedIndex = 3
             End Sub)
        ' The value is deleted before the check, so the stored keys shown must come from the
        ' earlier read.
        objIE.DeleteValue("ProxyServer")
        ' The per-protocol form gives http and https their own host and port, and with no ftp
        ' entry FTP gets "" and 0.
        Assert.Equal({"127.0.0.1", "3128", "127.0.0.2", "3129", "", "0"}, arrKeys.Select(Function(k) CStr(GetRegistryKey(k))))

        Dim asked As Func(Of Boolean) = WhenShown(Of frmProxy)(Sub(p)
                                                                    p.txtbProxyUser.Text = "proxyuser"
                                                                    p.txtbProxyPassword.Text = "proxypass"
                                                                    ' ValidateChildren runs before the boxes and OK, so
                                                                    ' the typed user and password are taken.
                                                                    p.ValidateChildren()
                                                                    p.ckbSavePassword.Checked = True
                                                                    p.chkContinueAutomaticSync.Checked = True
                                                                    p.btnOK.PerformClick()
                                                                End Sub)
        ' The test goes through the proxy to the closed address, so it fails, and the credential
        ' form is still answered and stored.
        OnUI(Sub() frm.btnTestConnection.PerformClick())
        Assert.True(asked())
        Assert.Equal(Language.FailedToConnectToBookmarksSyncServer, frm.txtbResponse.Text)
        Assert.Equal({"proxyuser", "proxypass", "True"}, {"ProxyUser", "ProxyPass", "ProxyAutoSync"}.Select(Function(k) CStr(GetRegistryKey(k))))

        ' Choice 0 and the real server make the test succeed and store ProxyEnable as 0.
        OnUI(Sub() frm.cboProxySettings.SelectedIndex = 0)
        SetCustomServer(frm, W.Root)
        OnUI(Sub() frm.btnTestConnection.PerformClick())
        Assert.Equal(Language.Success, frm.txtbResponse.Text)
        Assert.Equal(W.Root, CStr(GetRegistryKey("Root")))
        Assert.Equal("0", CStr(GetRegistryKey("ProxyEnable")))
        ' The credential test refuses a wrong password and passes the right one
        Dim strMD5 As String = CStr(GetRegistryKey("LastMD5"))
        ' Storing the hash of another password makes the credential test refuse. Putting the saved
        ' value back makes it pass.
        SetRegistryKey("LastMD5", GenerateHash("wrong"))
        Assert.NotEqual("OK", Server.TestUserCredentials())
        SetRegistryKey("LastMD5", strMD5)
        Assert.Equal("OK", Server.TestUserCredentials())
        CloseSettings(frm)
        DismissNotice(Language.YourProxySettingsHaveBeenUpdated)
    End Sub

    <Fact>
    Public Sub Step22_SettingsIntervalOptionsDisplayAndLanguage()
        Dim strLanguage As String = CStr(GetRegistryKey("Language"))
        ' The first menu item is held so the menu can be shown rebuilt after the language changes.
        Dim objFirst As MenuItem = PopupMenu.MenuItems(0)
        Dim frm As frmSettings = OpenSettings()
        OnUI(Sub()
                 ' 120 is stored as 7200000, which is 120 × 60 × 1000, so the interval is kept in
                 ' milliseconds.
                 frm.nudSyncInterval.Value = 120
                 frm.cboDefaultMergeAction.SelectedIndex = 0
                 frm.cboIllegalCharacters.SelectedIndex = 1
                 ' Unchecking the box stores IllegalIECharacterWarning as Ignore.
                 frm.ckbIllegalChars.Checked = False
                 Raise(frm.ckbAutoHideSearch, "OnClick", EventArgs.Empty)
                 frm.nudDelayTime.Value = 30
                 Raise(frm.ckbShowColumns, "OnClick", EventArgs.Empty)
                 frm.cboLanguage.SelectedIndex = 0
             End Sub)
        ' AutoHideSearch and ShowColumns were never set: each box shows Indeterminate, and one click stores True
        Assert.Equal({"7200000", "0", "1", "Ignore", "True", "30", "True", "en-US"}, _
            {"UIdleTime", "DefaultMergeAction", "IllegalCharacterAction", "IllegalIECharacterWarning", "AutoHideSearch", "AutoHideDelay", "ShowColumns", "Language"}.Select(Function(k) CStr(GetRegistryKey(k))))
        ' A different first item shows that choosing a language rebuilt the tray menu.
        Assert.NotSame(objFirst, PopupMenu.MenuItems(0))

        ' Changing the merge and illegal-character options back brings up a message box captioned
        ' PriveTro when the form closes, and Answer clicks its OK.
        Dim asked As Func(Of Boolean) = Answer("PriveTro")
        OnUI(Sub()
                 frm.cboDefaultMergeAction.SelectedIndex = 1
                 frm.cboIllegalCharacters.SelectedIndex = 0
                 frm.ckbIllegalChars.Checked = True
             End Sub)
        CloseSettings(frm)
        Assert.True(asked())
        ' The language that was stored is put back in the registry and in the UI culture, so later
        ' steps see their usual captions.
        SetRegistryKey("Language", strLanguage)
        OnUI(Sub() SetUICulture(strLanguage))
    End Sub

    <Fact>
    Public Sub Step23_StatusShowsUptimeSyncsCountsAndTheNextAutoSync()
        ' Turning auto-sync on shows a message box with the same caption as the menu item.
        Dim asked As Func(Of Boolean) = Answer(Language.AutomaticSynchronization)
        ClickMenu(Language.AutomaticSynchronization)
        Assert.True(asked())
        Assert.Equal("True", CStr(GetRegistryKey("AutoSync")))
        ClickMenu(Language.SynchronizationStatus)
        Dim frm As frmStatus = modMain.frmStatus
        Assert.True(Wait.Until(Function() frm.txtbStatusMessage.Text.EndsWith("seconds until next auto-sync"), 10))
        ' Running since is formatted with the current culture's full date-time pattern.
        Assert.Equal(Format(gdtStartTime, Globalization.CultureInfo.CurrentCulture.DateTimeFormat.FullDateTimePattern), frm.txtbRunningSince.Text)
        Assert.EndsWith(" seconds", frm.txtbUptime.Text)
        Dim dtStarted As DateTime = gdtStartTime
        ' Moving the start time back one day must show in the uptime text within 10 seconds, so
        ' the form recomputes it from gdtStartTime. It is put back afterwards.
        gdtStartTime = Now.AddDays(-1)
        Assert.True(Wait.Until(Function() frm.txtbUptime.Text.StartsWith("1 day 0 hours 0 minutes "), 10), frm.txtbUptime.Text)
        gdtStartTime = dtStarted
        Assert.Equal(gstrStatus, frm.txtbLastSynced.Text)
        ' The sequence number and the bookmark count appear as separate words in the two status
        ' labels.
        Assert.Contains(" " & gintSequenceNumber & " ", frm.lblStatus1.Text)
        Assert.Contains(" " & mobBookmarks.Count & " ", frm.lblStatus2.Text)

        asked = Answer(Language.AutomaticSynchronization)
        ClickMenu(Language.AutomaticSynchronization)
        Assert.True(asked())
        Assert.Equal("False", CStr(GetRegistryKey("AutoSync")))
        ' Once auto-sync is off, the status message becomes AutoSyncDisabled instead of the
        ' countdown.
        Assert.True(Wait.Until(Function() frm.txtbStatusMessage.Text = Language.AutoSyncDisabled, 10))
        OnUI(Sub() frm.Button3.PerformClick())
        Assert.False(frm.Visible)
    End Sub

    <Fact>
    Public Sub Step24_AboutShowsVersionAndSerialNumber()
        ClickMenu(Language.AboutPriveTro)
        Dim frm As frmAbout = Application.OpenForms.OfType(Of frmAbout)().First()
        Assert.Equal("3.0", frm.txtbClientVersion.Text)
        Assert.Equal("11.2 - [beta]", frm.txtbUpdateVersion.Text)
        ' The serial is five groups of four word characters joined by hyphens, and it equals the
        ' stored SN.
        Assert.Matches("^\w{4}(-\w{4}){4}$", frm.txtbSerialNumber.Text)
        Assert.Equal(CStr(GetRegistryKey("SN")), frm.txtbSerialNumber.Text)
        OnUI(Sub() frm.Button1.PerformClick())
    End Sub

    <Fact>
    Public Sub Step25_UpdateAnnouncedByTheServerIsDownloadedAndNotAskedAgain()
        ' UpdatePath and UpdateVersion were stored from what the server announced.
        Assert.Equal("setup.exe", CStr(GetRegistryKey("UpdatePath")))
        Assert.Equal("3.0.0.12.1", CStr(GetRegistryKey("UpdateVersion")))
        ' Check4Updates is private and shared, so it is reached by reflection and invoked with no
        ' instance.
        Dim Check4Updates As MethodInfo = GetType(modMain).GetMethod("Check4Updates", BindingFlags.NonPublic Or BindingFlags.Static)
        Dim strSetup As String = Path.Combine(Application.StartupPath, "setup.exe")
        ' A download from a server out of reach is no update to install
        Dim objListener As New Net.Sockets.TcpListener(Net.IPAddress.Loopback, 0)
        objListener.Start()
        SetRegistryKey("Root", "http://127.0.0.1:" & CType(objListener.LocalEndpoint, Net.IPEndPoint).Port)
        objListener.Stop()
        Dim failed As Func(Of Boolean) = WhenShown(Of frmUpdate)(Sub(f) f.btnDownload.PerformClick())
        OnUI(Sub() Check4Updates.Invoke(Nothing, Nothing))
        SetRegistryKey("Root", W.Root)
        ' The update form was shown, but a failed download requests no update.
        Assert.True(failed())
        Assert.False(gblnUpdateRequested)
        ' This time Don't ask again is checked before Download.
        Dim offered As Func(Of Boolean) = WhenShown(Of frmUpdate)(Sub(f)
                                                                      f.ckbDontAskAgain.Checked = True
                                                                      f.btnDownload.PerformClick()
                                                                  End Sub)
        Try
            OnUI(Sub() Check4Updates.Invoke(Nothing, Nothing))
            Assert.True(offered())
            Assert.Equal("the announced update", File.ReadAllText(strSetup))
            ' found in the program's folder and started (a text file here, that cannot start)
            Assert.Equal("True", CStr(GetRegistryKey("UpdateInProgress")))
        Finally
            ' The downloaded setup.exe is removed even when an assertion above fails.
            File.Delete(strSetup)
        End Try
        Assert.Equal("True", CStr(GetRegistryKey("UpdateIgnore")))

        ' The call is posted instead of run through OnUI. If it offered the update again, the form
        ' would block it, and the 5-second wait would fail with that message.
        Dim objNextStart As IAsyncResult = PopupControl.BeginInvoke(New Func(Of Object)(Function() Check4Updates.Invoke(Nothing, Nothing)))
        Assert.True(Wait.Until(Function() objNextStart.IsCompleted, 5), "the update was offered again")
        ' After declining for good, UpdatePath is emptied.
        Assert.Equal("", CStr(GetRegistryKey("UpdatePath")))
    End Sub

    <Fact>
    Public Sub Step26_WebPagesOpenInTheRegisteredBrowser()
        RegisterBrowser()
        ' The tree is cleared so the last assertion shows it filled again by the steps below.
        OnUI(Sub() BookTree.tvPopup.Nodes.Clear())
        For Each strItem As String In {Language.SearchFavorites, Language.RestoreDeletedLinks, Language.FindDuplicateLinks, Language.FindDeadLinks, _
                                       Language.PriveTroToolbar, Language.SubscribeNow, Language.SocialBookmarks, Language.Help}
            ClickMenu(strItem)
        Next
        ' No Root stored: the pages open at the default server
        Dim strRoot As String = CStr(GetRegistryKey("Root"))
        ' With Root deleted, Help opens at the default server. It is the only page in the expected
        ' list that is not under W.Root.
        RegistryDeleteKey("Root")
        ClickMenu(Language.Help)
        SetRegistryKey("Root", strRoot)
        ' LoadPopups runs after Root is put back.
        LoadPopups()
        ClickMenu(Language.SynchronizationStatus)
        ' LinkLabel has no public click, so the private OnLinkClicked is raised with its first
        ' link.
        OnUI(Sub() Raise(modMain.frmStatus.llViewAccount, "OnLinkClicked", New LinkLabelLinkClickedEventArgs(modMain.frmStatus.llViewAccount.Links(0))))
        OnUI(Sub() modMain.frmStatus.Button3.PerformClick())
        Dim arrPages() As String = {"bms/searchbm.php", "bms/undelete.php", "bms/duplicate.php", "bms/deadlink.php", "toolbar/index.php", _
                                    "common/presales.php", "search/index.php", "help/reference.html", "common/profile.php"}
        ' Nine pages plus the Help opened without Root make ten lines.
        Assert.True(Wait.Until(Function() Opened.Split({vbLf}, StringSplitOptions.RemoveEmptyEntries).Length = arrPages.Length + 1, 20))
        ' Both sides are sorted, because the browser processes can append in any order.
        Assert.Equal(arrPages.Select(Function(p) W.Root & "/" & p).Concat({"http://www.norvovik.com/help/reference.html"}).OrderBy(Function(s) s), Opened.Split({vbLf}, StringSplitOptions.RemoveEmptyEntries).OrderBy(Function(s) s))
        Assert.True(BookTree.tvPopup.GetNodeCount(True) > 0)
    End Sub

    <Fact>
    Public Sub Step27_HideNotifyIconHidesAndShowsTheIcon()
        ' Hiding the icon asks first, through a message box captioned Hide Tray Icon.
        Dim asked As Func(Of Boolean) = Answer("Hide Tray Icon")
        ClickMenu(Language.HideNotifyIcon)
        Assert.True(asked())
        Assert.False(mobNotifyIcon.Visible)
        Assert.Equal("True", CStr(GetRegistryKey("HideTrayIcon")))
        Assert.True(FindItem(mobContextMenu.MenuItems, Language.HideNotifyIcon).Checked)
        ' A second click shows the icon again, stores False and unchecks the item.
        ClickMenu(Language.HideNotifyIcon)
        Assert.True(mobNotifyIcon.Visible)
        Assert.Equal("False", CStr(GetRegistryKey("HideTrayIcon")))
        Assert.False(FindItem(mobContextMenu.MenuItems, Language.HideNotifyIcon).Checked)
    End Sub

    <Fact>
    Public Sub Step28_WarningWithErrorReportsOnReachesTheServer()
        Dim frm As frmSettings = OpenSettings()
        ' With error reporting on, LogIT of a warning must write a report to errorlog.txt.
        OnUI(Sub() frm.ckbErrorReporting.Checked = True)
        CloseSettings(frm)
        LogIT("Test warning", EventLogEntryType.Warning)
        Dim strReport As String = File.ReadAllText(Path.Combine(W.Folder, "errorlog.txt"))
        Assert.Contains("Email: " & TestWorld.Email & vbCrLf, strReport)
        ' SN is followed directly by an LTU line.
        Assert.Contains("SN: " & CStr(GetRegistryKey("SN")) & vbCrLf & "LTU", strReport)
        Assert.Contains("ETYPE: Warning" & vbCrLf & "ETEXT: Test warning" & vbCrLf, strReport)
        frm = OpenSettings()
        OnUI(Sub() frm.ckbErrorReporting.Checked = False)
        CloseSettings(frm)
        ' Turning reporting off again is stored as SendErrorReports False.
        Assert.Equal("False", CStr(GetRegistryKey("SendErrorReports")))
    End Sub

    Private Shared Function FindItem(ByVal Items As Menu.MenuItemCollection, ByVal Text As String) As MenuItem
        ' The search is depth-first in menu order, so the first caption that matches wins,
        ' submenus included. When nothing matches it gives Nothing.
        For Each objItem As MenuItem In Items
            If objItem.Text = Text Then Return objItem
            Dim objFound As MenuItem = FindItem(objItem.MenuItems, Text)
            If objFound IsNot Nothing Then Return objFound
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Clicks the tray menu's item (or Tools item) captioned Text, as the user does.
    ''' </summary>
    Private Shared Sub ClickMenu(ByVal Text As String)
        ' A caption that is not found gives Nothing, so PerformClick throws and the step fails.
        OnUI(Sub() FindItem(mobContextMenu.MenuItems, Text).PerformClick())
    End Sub

    ''' <summary>
    ''' Types Address on the Server tab and goes back to the Connection tab.
    ''' </summary>
    Private Shared Sub SetCustomServer(ByVal frm As frmSettings, ByVal Address As String)
        OnUI(Sub()
                 frm.tctlSettings.SelectedTab = frm.tabServer
                 frm.txtbURI.Text = Address
                 ' ValidateChildren makes the form take the typed address before the tab changes.
                 frm.ValidateChildren()
                 frm.tctlSettings.SelectedTab = frm.tabConnection
             End Sub)
    End Sub

    ''' <summary>
    ''' Closes the dialog without waiting on the UI thread, so that a dialog refusing to close fails
    ''' the test instead of stopping it.
    ''' </summary>
    Private Shared Sub CloseSettings(ByVal frm As frmSettings)
        ' The close is posted instead of waited for, so a dialog that refuses to close fails the
        ' 10-second check here.
        PopupControl.BeginInvoke(New MethodInvoker(AddressOf frm.Close))
        Assert.True(Wait.Until(Function() frm.IsDisposed, 10), "the settings dialog did not close")
    End Sub

    ''' <summary>
    ''' Waits for the notice window showing Message and closes it, as its close box does, so that its
    ''' own message loop no longer runs beside the program's.
    ''' </summary>
    Private Shared Sub DismissNotice(ByVal Message As String)
        Dim frm As frmNotice = Nothing
        Assert.True(Wait.Until(Function()
                                   frm = Application.OpenForms.OfType(Of frmNotice)().First()
                                   Return frm.Visible
                               End Function, 10), "no notice")
        Assert.Equal(Message, frm.txtbNotice.Text)
        ' Close runs on the notice's own thread, which is the thread that owns the form.
        frm.Invoke(New MethodInvoker(AddressOf frm.Close))
        Assert.True(Wait.Until(Function() Not gblnNoticeShowing, 10))
    End Sub

    Private Shared Function OpenSettings() As frmSettings
        ClickMenu(Language.ProgramSettings)
        ' First throws when the settings form did not open.
        Return Application.OpenForms.OfType(Of frmSettings)().First()
    End Function

    ''' <summary>
    ''' Raises a click the public API has no method for (a PictureBox, a link).
    ''' </summary>
    Private Shared Sub Raise(ByVal Ctl As Control, ByVal Method As String, ByVal Args As EventArgs)
        ' The method is looked up by name among non-public instance methods, so "OnClick" with
        ' EventArgs.Empty raises Click.
        Ctl.GetType().GetMethod(Method, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(Ctl, New Object() {Args})
    End Sub

    ''' <summary>
    ''' From another thread: once a form of type T is shown (and Match accepts it), runs Action on it
    ''' on the UI thread. The function returned tells whether that has happened.
    ''' </summary>
    Private Shared Function WhenShown(Of T As Form)(ByVal Action As Action(Of T), Optional ByVal Match As Func(Of T, Boolean) = Nothing) As Func(Of Boolean)
        ' blnDone is shared between the polling thread and the function returned to the caller.
        Dim blnDone As Boolean = False
        ' Polling runs on a separate thread, so a modal form that blocks the caller's OnUI call
        ' can still be found and answered.
        Dim thd As New Thread(Sub()
                                  Wait.Until(Function()
                                                 OnUI(Sub()
                                                          ' Only a visible form of type T that Match accepts
                                                          ' is taken. Without Match, the first visible one is
                                                          ' taken.
                                                          Dim frm As T = Application.OpenForms.OfType(Of T)().FirstOrDefault(Function(f) f.Visible AndAlso (Match Is Nothing OrElse Match(f)))
                                                          If frm Is Nothing Then Exit Sub
                                                          ' blnDone is set before Action runs, so the result
                                                          ' reads true even when Action does not return at
                                                          ' once.
                                                          blnDone = True
                                                          Action(frm)
                                                      End Sub)
                                                 Return blnDone
                                             End Function, 30)
                              End Sub)
        ' As a background thread, it does not keep the process alive when nothing matches within
        ' the 30 seconds.
        thd.IsBackground = True
        thd.Start()
        Return Function() blnDone
    End Function

    ''' <summary>
    ''' Clicks OK in the next message box captioned Caption.
    ''' </summary>
    Private Shared Function Answer(ByVal Caption As String) As Func(Of Boolean)
        ' The OK button is found by its text among the form's direct controls.
        Dim OK As Func(Of Form, Button) = Function(f) f.Controls.OfType(Of Button)().FirstOrDefault(Function(b) b.Text = "OK")
        ' Match needs both the caption and an OK button, so a form with that caption but no OK is
        ' not clicked.
        Return WhenShown(Of Form)(Sub(f) OK(f).PerformClick(), Function(f) f.Text = Caption AndAlso OK(f) IsNot Nothing)
    End Function
End Class
