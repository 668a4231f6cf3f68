Imports PriveTro

Partial Public Class ProgramTests
    ''' <summary>
    ''' Turns automatic sync on (the OK answers the dialog the click opens), then edits both
    ''' browsers' files outside the program. The file changes alone must start a sync that carries
    ''' each browser's addition to the server and into the other browser's file. Automatic sync is
    ''' turned off again before the test ends.
    ''' </summary>
    <Fact>
    Public Sub Step05_AutomaticSyncStartsOnABookmarkFileChange()
        AnswerNextDialog("OK")
        OnUI(Sub() mobContextMenu.MenuItems(MenuItems.AutoSync).PerformClick())
        Assert.True(Wait.Until(Function() gblnAutoSyncSelected AndAlso gintState = State.IDLE, 10))
        ' WriteFirefox rewrites the whole file, so only these four entries remain in it.
        W.WriteFirefox(New String() {"Linux|https://kernel.org/", "News\Added|https://added.example/", "Opera Home|https://opera.example/", "Auto|https://auto.example/"})
        ' The appended record uses vbLf line ends, the same format WriteOpera writes.
        File.AppendAllText(W.OperaFile, vbLf & "#URL" & vbLf & vbTab & "NAME=Second" & vbLf & vbTab & "URL=https://second.example/" & vbLf)
        Assert.True(Wait.Until(Function() W.ServerURLs().Contains("https://auto.example/") AndAlso W.ServerURLs().Contains("https://second.example/"), 60))
        ' Waits for the reverse direction: each browser's file must hold the other's addition,
        ' with the state back at IDLE.
        Assert.True(Wait.Until(Function() gintState = State.IDLE AndAlso File.ReadAllText(W.OperaFile).Contains("https://auto.example/") AndAlso File.ReadAllText(W.FirefoxFile).Contains("https://second.example/"), 60))
        AnswerNextDialog("OK")
        OnUI(Sub() mobContextMenu.MenuItems(MenuItems.AutoSync).PerformClick())
        Assert.True(Wait.Until(Function() Not gblnAutoSyncSelected, 10))
    End Sub

    <Fact>
    Public Sub Step06_AnotherRequestReceivesTheStoredSet()
        Dim blnParsed As Boolean
        ' A message with four fields shows, and the parse goes on to the end
        AnswerNextDialog("OK")
        ' The dialog answer is queued first, because the message box blocks the UI thread and OnUI
        ' would otherwise time out after a minute.
        OnUI(Sub() blnParsed = Server.ParseServerResponse("*A,Hello,PriveTro,MB_OK" & vbCr & "*Z"))
        Assert.True(blnParsed)
        OnUI(Sub() blnParsed = Server.ParseServerResponse(Server.RequestServerBookmarks(True)))
        Assert.True(blnParsed)
        ' Both lists are sorted, so the stored set must match the server's URLs in content,
        ' whatever the order.
        Assert.Equal(W.ServerURLs().OrderBy(Function(s) s).ToArray(), mobServerBookmarks.Values.Cast(Of BMSBookmark)().Select(Function(b) b.URL).OrderBy(Function(s) s).ToArray())
    End Sub

    <Fact>
    Public Sub Step07_ErrorReportIsStoredByTheServer()
        Server.PostErrorLog("Warning", "disk full")
        Dim strLog As String = Path.Combine(W.Folder, "errorlog.txt")
        ' Until swallows exceptions, so a log file that does not exist yet counts as not yet
        ' written.
        Assert.True(Wait.Until(Function() File.ReadAllText(strLog).Contains("disk full"), 10))
    End Sub

    <Fact>
    Public Sub Step15_ChangesWhileFirefoxRunsAreBankedAndReachItsFileAfterwards()
        Dim strBank As String = Path.Combine(W.Folder, "ff", TestWorld.Email & ".bmsadd.xml")
        File.WriteAllText(Path.Combine(W.Folder, "ff", "prefs.js"), "user_pref(""browser.places.importBookmarksHTML"", false);" & vbLf)
        Dim strFirefox As String = Path.Combine(W.Folder, "firefox")
        ' A copy of /bin/sleep named firefox keeps a process of that name running for 600 seconds.
        File.Copy("/bin/sleep", strFirefox, True)
        Dim objFirefox As Process = Process.Start(strFirefox, "600")
        Try
            Dim strBefore As String = File.ReadAllText(W.FirefoxFile)
            Dim dtStart As DateTime = Now
            File.AppendAllText(W.OperaFile, vbCrLf & "#URL" & vbCrLf & vbTab & "NAME=Banked" & vbCrLf & vbTab & "URL=https://banked.example/" & vbCrLf)
            OnUI(Sub() mobContextMenu.MenuItems(MenuItems.SyncNow).PerformClick())
            Assert.True(Wait.Until(Function() Synced(dtStart), 60))
            Assert.Contains("https://banked.example/", W.ServerURLs())
            ' While that process runs, Firefox's file must stay unchanged, and the new URL goes to
            ' the bank file instead.
            Assert.Equal(strBefore, File.ReadAllText(W.FirefoxFile))
            Assert.Contains("https://banked.example/", File.ReadAllText(strBank))
        Finally
            ' Killed in Finally so the process cannot outlive a failed assertion, and awaited so
            ' the next sync sees it gone.
            objFirefox.Kill()
            objFirefox.WaitForExit()
        End Try
        ' Firefox closed: a rename in Opera, and Firefox's file takes the whole set
        Dim dtSecond As DateTime = Now
        File.WriteAllText(W.OperaFile, File.ReadAllText(W.OperaFile).Replace("NAME=Linux" & vbCrLf, "NAME=Linux Kernel" & vbCrLf))
        OnUI(Sub() mobContextMenu.MenuItems(MenuItems.SyncNow).PerformClick())
        Assert.True(Wait.Until(Function() Synced(dtSecond), 60))
        Dim strFirefoxFile As String = File.ReadAllText(W.FirefoxFile)
        Assert.Contains(">Linux Kernel</A>", strFirefoxFile)
        Assert.DoesNotContain(">Linux</A>", strFirefoxFile)
        Dim arrServer() As String = W.ServerURLs().OrderBy(Function(s) s).ToArray()
        Assert.Contains("https://banked.example/", arrServer)
        ' Every HREF in Firefox's file, sorted, must equal the server's sorted URLs, the banked
        ' one included.
        Assert.Equal(arrServer, Text.RegularExpressions.Regex.Matches(strFirefoxFile, "HREF=""([^""]*)""").Cast(Of Text.RegularExpressions.Match)().Select(Function(m) m.Groups(1).Value).OrderBy(Function(s) s).ToArray())
        ' The bank file is gone once its entries have reached Firefox's file.
        Assert.False(File.Exists(strBank))
    End Sub
End Class
