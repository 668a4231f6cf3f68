Imports System.Reflection
Imports Microsoft.Win32
Imports PriveTro

''' <summary>
''' The synced bookmarks as the user reaches them: the search pane, the bookmark menu, backup and
''' notices. Web pages go to a browser.exe in W.Folder that appends each URL to opened.txt.
''' </summary>
Partial Public Class ProgramTests

    ''' <summary>
    ''' Gives everything the browser script has appended so far, one URL per line. Before any page
    ''' has opened, or after RegisterBrowser has deleted the file, it gives an empty string, so the
    ''' Contains checks simply keep waiting.
    ''' </summary>
    Private ReadOnly Property Opened() As String
        Get
            Dim strFile As String = Path.Combine(W.Folder, "opened.txt")
            Return If(File.Exists(strFile), File.ReadAllText(strFile), "")
        End Get
    End Property

    ''' <summary>
    ''' The tree node of the master set's bookmark with this URL.
    ''' </summary>
    Private Shared Function NodeOf(ByVal URL As String) As TreeNode
        ' First throws when no bookmark in mobBookmarks has exactly this URL, so callers only ask
        ' for URLs that earlier steps put there.
        Dim b As BMSBookmark = mobBookmarks.Values.Cast(Of BMSBookmark)().First(Function(x) x.URL = URL)
        ' The node key is the bookmark's path passed through AddTrailing with a backslash, then
        ' its name, then its URL. The search covers all levels, and taking index 0 throws when no
        ' node has that key, for example after the tree was cleared.
        Return BookTree.tvPopup.Nodes.Find(AddTrailing(b.Path, "\"c) & b.Name & b.URL, True)(0)
    End Function

    Private Sub Search(ByVal Text As String)
        ' Typing into the box and clicking the button on the UI thread runs the search the same
        ' way a user's query does.
        OnUI(Sub()
                 BookTree.txtbSearch.Text = Text
                 BookTree.btnSearch.PerformClick()
             End Sub)
    End Sub

    ''' <summary>
    ''' Registers browser.exe as the program that opens web pages, with an empty opened.txt.
    ''' </summary>
    Private Sub RegisterBrowser()
        ' The file must stay at this name, because the registry value below points to it.
        Dim strBrowser As String = Path.Combine(W.Folder, "browser.exe")
        ' The script appends its first argument and a newline to opened.txt, which is what Opened
        ' reads back.
        File.WriteAllText(strBrowser, "#!/bin/sh" & vbLf & "echo ""$1"" >> """ & Path.Combine(W.Folder, "opened.txt") & """" & vbLf)
        ' Waiting for chmod makes the script executable before anything can try to start it.
        Process.Start("chmod", "+x """ & strBrowser & """").WaitForExit()
        Registry.LocalMachine.CreateSubKey("SOFTWARE\Classes\HTTP\shell\open")
        ' The script becomes the default (empty-named) value of the HTTP open command, so web
        ' pages reach it instead of a real browser.
        Registry.ClassesRoot.CreateSubKey("HTTP\shell\open\command").SetValue("", strBrowser)
        ' Deleting the log after registering leaves each calling step with an empty Opened, so its
        ' counts and checks see only its own pages.
        File.Delete(Path.Combine(W.Folder, "opened.txt"))
    End Sub

    <Fact>
    Public Sub Step10_SearchPaneFindsTitlesAndURLsOpensAndLocates()
        RegisterBrowser()

        ' The pane is opened through the tray menu's Search item, as the user reaches it.
        OnUI(Sub() mobContextMenu.MenuItems(MenuItems.Search).PerformClick())
        Assert.True(BookTree.Visible)
        ' Linux is the tree title of the kernel.org bookmark, and its node is found by the key
        ' that NodeOf builds.
        Assert.Equal("Linux", NodeOf("https://kernel.org/").Text)
        ' A nonzero alpha means the first node is drawn with a colour that is not fully
        ' transparent.
        Assert.NotEqual(0, BookTree.tvPopup.Nodes(0).ForeColor.A)
        ' The one-letter query "k" keeps Panel2 collapsed, so no result list is shown for it.
        Search("k")
        Assert.True(BookTree.SplitContainer.Panel2Collapsed)
        ' "adde" matches only the title Added, so the list holds exactly that one item.
        Search("adde")
        Assert.Equal(New String() {"Added"}, BookTree.LVSearch.Items.Cast(Of ListViewItem)().Select(Function(i) i.Text).ToArray())
        ' With URIs included in the search, the text kernel.org now finds the Linux bookmark by
        ' its URL.
        OnUI(Sub() BookTree.chkbSearchInURIS.Checked = True)
        Search("kernel.org")
        Assert.Equal("Linux", BookTree.LVSearch.Items(0).Text)

        OnUI(Sub()
                 ' Open and Locate act on the focused result. Collapse all comes between them, so
                 ' Locate must expand the tree again to reach the node.
                 BookTree.LVSearch.Items(0).Focused = True
                 BookTree.OpenToolStripMenuItem.PerformClick()
                 BookTree.cmsCollapseAll.PerformClick()
                 BookTree.LocateToolStripMenuItem.PerformClick()
             End Sub)
        ' The script runs in its own process, so the test polls the log for up to 10 seconds.
        Assert.True(Wait.Until(Function() Opened.Contains("https://kernel.org/"), 10))
        ' A located node is marked with the Highlight back colour.
        Assert.Equal(Drawing.SystemColors.Highlight, NodeOf("https://kernel.org/").BackColor)
    End Sub

    <Fact>
    Public Sub Step11_RenameAndDeleteInThePaneReachServerAndBrowsers()
        ' The time taken before the rename is the time that Synced is asked about below.
        Dim dtStart As DateTime = Now
        OnUI(Sub()
                 ' Renaming goes through label editing. BeginEdit puts a TextBox among the tree's
                 ' controls, its text is set, and EndEdit(False) commits the edit instead of
                 ' cancelling it.
                 BookTree.tvPopup.SelectedNode = NodeOf("https://added.example/")
                 BookTree.tvPopup.SelectedNode.BeginEdit()
                 BookTree.tvPopup.Controls.OfType(Of TextBox)().First().Text = "Added Later"
                 BookTree.tvPopup.SelectedNode.EndEdit(False)
                 ' The node is found under its new key before the next sync rebuilds the tree
                 Assert.Equal("Added Later", NodeOf("https://added.example/").Text)
             End Sub)
        ' After the sync, data.txt holds the new path once it is URL-decoded.
        Assert.True(Wait.Until(Function() Synced(dtStart), 60))
        Assert.Contains("\News\Added Later", Web.HttpUtility.UrlDecode(File.ReadAllText(Path.Combine(W.Folder, "data.txt"))))

        dtStart = Now
        ' The answer is queued before the click, so the delete question is confirmed with Yes.
        AnswerNextDialog("Yes")
        OnUI(Sub()
                 mobContextMenu.MenuItems(MenuItems.Search).PerformClick()
                 BookTree.tvPopup.SelectedNode = NodeOf("https://opera.example/")
                 BookTree.cmsDelete.PerformClick()
             End Sub)
        ' The Firefox file loses the URL at once, before the pane closes or any sync runs.
        Assert.DoesNotContain("https://opera.example/", File.ReadAllText(W.FirefoxFile))
        OnUI(Sub() BookTree.Close())
        ' The server only shows the rename and the delete after the pane closes and a later sync
        ' finishes.
        Assert.True(Wait.Until(Function() Synced(dtStart), 60))
        ' The four URLs are sorted, so the check does not depend on server order, and
        ' opera.example is gone from them.
        Assert.Equal(New String() {"https://added.example/", "https://auto.example/", "https://kernel.org/", "https://second.example/"}, W.ServerURLs().OrderBy(Function(s) s).ToArray())
        Assert.Contains(">Added Later</A>", File.ReadAllText(W.FirefoxFile))
        Assert.DoesNotContain("https://opera.example/", File.ReadAllText(W.OperaFile))
    End Sub

    <Fact>
    Public Sub Step12_BookmarkMenuOnALeftClickOpensTheURL()
        ' NotifyIcon keeps its window in the private field "window". That window is the control
        ' the menu reports as its SourceControl, and its coordinates place the cursor.
        Dim objIconWindow As Control = CType(GetType(NotifyIcon).GetField("window", BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(mobNotifyIcon), Control)
        ' The cursor moves to a point given in icon-window coordinates. The private OnMouseUp is
        ' then posted with a left button through PopupControl.BeginInvoke, so it runs later on the
        ' UI loop and not inside this call.
        Dim LeftMouseUpAt As Action(Of System.Drawing.Point) = Sub(ptOnIcon)
                                                    OnUI(Sub() Cursor.Position = objIconWindow.PointToScreen(ptOnIcon))
                                                    PopupControl.BeginInvoke(New MethodInvoker(Sub() GetType(NotifyIcon).GetMethod("OnMouseUp", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(mobNotifyIcon, New Object() {New MouseEventArgs(MouseButtons.Left, 1, 0, 0, 0)})))
                                                End Sub
        ' The mouse-up of a click elsewhere that closed a menu reaches the icon too: it opens no menu
        LeftMouseUpAt(New System.Drawing.Point(objIconWindow.Width + 100, objIconWindow.Height + 100))
        ' DoEvents lets the posted mouse-up run before the menu is checked.
        OnUI(Sub() Application.DoEvents())
        Assert.Null(PopupMenu.SourceControl)
        ' A double-click as Mono gets it: the second press comes to the icon as a double-click, unless a
        ' menu opened by the first click's mouse-up takes it and closes. It synchronizes and opens no menu
        Dim dtStart As DateTime = Now
        ' The first click lands inside the icon at (1,1), and the 250 ms let its posted mouse-up
        ' run.
        LeftMouseUpAt(New System.Drawing.Point(1, 1))
        Threading.Thread.Sleep(250)
        OnUI(Sub()
                 ' With no menu open, the double-click is raised on the icon window. Otherwise the
                 ' menu that opened is hidden through its private Hide, as the second press would
                 ' close it.
                 If PopupMenu.SourceControl Is Nothing Then
                     Raise(objIconWindow, "OnDoubleClick", EventArgs.Empty)
                 Else
                     GetType(ContextMenu).GetMethod("Hide", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(PopupMenu, Nothing)
                 End If
             End Sub)
        ' The mouse-up that follows the second press must open no menu, and a sync must start.
        LeftMouseUpAt(New System.Drawing.Point(1, 1))
        Assert.True(Wait.Until(Function() Synced(dtStart), 60))
        Assert.Null(PopupMenu.SourceControl)
        ' Once the sync is over, a single click opens the menu on the icon window.
        LeftMouseUpAt(New System.Drawing.Point(1, 1))
        Assert.True(Wait.Until(Function() PopupMenu.SourceControl Is objIconWindow, 10))
        Dim lstItems As List(Of String) = PopupMenu.MenuItems.Cast(Of MenuItem)().Select(Function(m) m.Text).ToList()
        ' "-" is a separator, and News is a folder whose first entry is the bookmark renamed in
        ' step 11.
        Assert.Equal(New String() {"Auto", "Linux", "Second", "News", "-", "PriveTro Website"}, lstItems.ToArray())
        Dim objAdded As MenuItem = PopupMenu.MenuItems(3).MenuItems(0)
        Assert.Equal("Added Later", objAdded.Text)
        ' The user's click: Mono's menu closes, then the item is clicked
        OnUI(Sub()
                 ' Hide comes before PerformClick, matching the order in which Mono closes its
                 ' menu before the click.
                 GetType(ContextMenu).GetMethod("Hide", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(PopupMenu, Nothing)
                 objAdded.PerformClick()
             End Sub)
        Assert.True(Wait.Until(Function() Opened.Contains("https://added.example/"), 10))
        ' The website item keeps its own URL after a bookmark was clicked
        OnUI(Sub() PopupMenu.MenuItems(5).PerformClick())
        Assert.True(Wait.Until(Function() Opened.Contains("http://www" & vbLf), 10))
    End Sub

    <Fact>
    Public Sub Step13_NoticeShowsTitleTextAndLinkForItsTimeThenCloses()
        ' Waiting for an earlier notice to go away makes sure the form found below is this one.
        Assert.True(Wait.Until(Function() Not gblnNoticeShowing, 20))
        Dim dtStart As DateTime = Now
        ' The check at the end expects the notice to close between 5 and 15 seconds after this
        ' call.
        ShowNotice("Bookmarks checked", 5, W.Root & "/help/faq.html", "Checked")
        Dim frm As frmNotice = Nothing
        ' The form is created asynchronously, so open forms are polled until a visible frmNotice
        ' appears.
        Assert.True(Wait.Until(Function()
                                   frm = Application.OpenForms.OfType(Of frmNotice)().FirstOrDefault()
                                   Return frm IsNot Nothing AndAlso frm.Visible
                               End Function, 10))
        Assert.Equal("Checked", frm.txtbTitle.Text)
        Assert.Equal("Bookmarks checked", frm.txtbNotice.Text)
        Assert.Equal(W.Root & "/help/faq.html", CStr(frm.lnkMoreInfo.Tag))
        ' Made on the program's UI thread, as Mono's X11 driver needs
        Dim blnOnUI As Boolean
        ' InvokeRequired is false inside OnUI only when the form belongs to the thread that OnUI
        ' runs on.
        OnUI(Sub() blnOnUI = Not frm.InvokeRequired)
        Assert.True(blnOnUI)
        Assert.True(Wait.Until(Function() Not gblnNoticeShowing, 20))
        Assert.InRange((Now - dtStart).TotalSeconds, 5, 15)
    End Sub

    <Fact>
    Public Sub Step14_BackupReadBackByRestoreGivesTheSameBookmarks()
        Dim strFile As String = Path.Combine(W.Folder, "backup.html")
        ' The server's sorted URLs are captured before the backup and compared after each restore.
        Dim arrURLs() As String = W.ServerURLs().OrderBy(Function(s) s).ToArray()
        ' Two answers are queued in the order the dialogs appear: the save dialog gets the path,
        ' then the confirmation gets OK.
        AnswerNextDialog("Save", strFile)
        AnswerNextDialog("OK")
        OnUI(Sub() mobContextMenu.MenuItems(MenuItems.Tools).MenuItems(SubMenuItems.Backup).PerformClick())
        Dim strBackup As String = File.ReadAllText(strFile)
        Assert.StartsWith("<!DOCTYPE NETSCAPE-Bookmark-file-1>", strBackup)
        Assert.Contains("<H3 ID=", strBackup)
        Assert.Contains("<A HREF=""https://added.example/"">Added Later</A>", strBackup)

        ' The Firefox file is overwritten with a different set that adds extra.example, so the
        ' restore must replace it and not merge with it.
        W.WriteFirefox(New String() {"Linux|https://kernel.org/", "Extra|https://extra.example/"})
        ' Yes confirms the restore, and Open gives the backup file to the open dialog.
        AnswerNextDialog("Yes")
        AnswerNextDialog("Open", strFile)
        OnUI(Sub() mobContextMenu.MenuItems(MenuItems.Tools).MenuItems(SubMenuItems.Restore).PerformClick())
        Assert.Equal(arrURLs, W.ServerURLs().OrderBy(Function(s) s).ToArray())
        Assert.Contains(">Added Later</A>", File.ReadAllText(W.FirefoxFile))
        Assert.DoesNotContain("https://extra.example/", File.ReadAllText(W.FirefoxFile))
        ' The program must be back in its IDLE state when the restore is over.
        Assert.Equal(State.IDLE, CType(gintState, State))
        DismissNotice(PriveTro.My.Resources.Language.YourBookmarksHaveBeenRestored)

        ' An older file: folders without an ID keep their own bookmarks, and a last visit stays one
        Dim strOld As String = Path.Combine(W.Folder, "old.html")
        ' The file has H3 folders with no ID attribute and one bookmark with LAST_VISIT, in two
        ' separate folders A and B.
        File.WriteAllText(strOld, String.Join(vbLf, {"<!DOCTYPE NETSCAPE-Bookmark-file-1>", "<DL><p>", "<DT><H3 ADD_DATE=""1"">A</H3>", "<DL><p>", _
            "<DT><A HREF=""https://one.example/"" LAST_VISIT=""1170000000"">One</A>", "</DL><p>", "<DT><H3 ADD_DATE=""1"">B</H3>", "<DL><p>", _
            "<DT><A HREF=""https://two.example/"">Two</A>", "</DL><p>", "</DL><p>", ""}))
        ' Each restore needs both answers queued before the menu click, and its notice dismissed
        ' afterwards.
        Dim RestoreFile As Action(Of String) = Sub(strName)
                                               AnswerNextDialog("Yes")
                                               AnswerNextDialog("Open", strName)
                                               OnUI(Sub() mobContextMenu.MenuItems(MenuItems.Tools).MenuItems(SubMenuItems.Restore).PerformClick())
                                               DismissNotice(PriveTro.My.Resources.Language.YourBookmarksHaveBeenRestored)
                                           End Sub
        RestoreFile(strOld)
        ' Two is kept under its own folder B, not under A.
        Assert.Equal("B", mobBookmarks.Values.Cast(Of BMSBookmark)().First(Function(b) b.URL = "https://two.example/").Path)
        AnswerNextDialog("Save", strOld & ".html")
        AnswerNextDialog("OK")
        OnUI(Sub() mobContextMenu.MenuItems(MenuItems.Tools).MenuItems(SubMenuItems.Backup).PerformClick())
        ' A second backup writes the LAST_VISIT value back unchanged.
        Assert.Contains(" LAST_VISIT=""1170000000"">One</A>", File.ReadAllText(strOld & ".html"))
        ' Restoring the first backup brings the server back to the URLs captured at the start.
        RestoreFile(strFile)
        Assert.Equal(arrURLs, W.ServerURLs().OrderBy(Function(s) s).ToArray())
    End Sub
End Class
