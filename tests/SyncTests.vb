Imports PriveTro

Partial Public Class ProgramTests
    <Fact>
    Public Sub J05_AutomaticSyncStartsOnABookmarkFileChange()
        AnswerNextDialog("OK")
        OnUI(Sub() mobContextMenu.MenuItems(MenuItems.AutoSync).PerformClick())
        Assert.True(Wait.Until(Function() gblnAutoSyncSelected AndAlso gintState = State.IDLE, 10))
        W.WriteFirefox(New String() {"Linux|https://kernel.org/", "News\Added|https://added.example/", "Opera Home|https://opera.example/", "Auto|https://auto.example/"})
        File.AppendAllText(W.OperaFile, vbLf & "#URL" & vbLf & vbTab & "NAME=Second" & vbLf & vbTab & "URL=https://second.example/" & vbLf)
        Assert.True(Wait.Until(Function() W.ServerURLs().Contains("https://auto.example/") AndAlso W.ServerURLs().Contains("https://second.example/"), 60))
        Assert.True(Wait.Until(Function() gintState = State.IDLE AndAlso File.ReadAllText(W.OperaFile).Contains("https://auto.example/") AndAlso File.ReadAllText(W.FirefoxFile).Contains("https://second.example/"), 60))
        AnswerNextDialog("OK")
        OnUI(Sub() mobContextMenu.MenuItems(MenuItems.AutoSync).PerformClick())
        Assert.True(Wait.Until(Function() Not gblnAutoSyncSelected, 10))
    End Sub

    <Fact>
    Public Sub J06_AnotherRequestReceivesTheStoredSet()
        Dim blnParsed As Boolean
        OnUI(Sub() blnParsed = Server.ParseServerResponse(Server.RequestServerBookmarks(True)))
        Assert.True(blnParsed)
        Assert.Equal(W.ServerURLs().OrderBy(Function(s) s).ToArray(), mobServerBookmarks.Values.Cast(Of BMSBookmark)().Select(Function(b) b.URL).OrderBy(Function(s) s).ToArray())
    End Sub

    <Fact>
    Public Sub J07_ErrorReportIsStoredByTheServer()
        Server.PostErrorLog("Warning", "disk full")
        Dim strLog As String = Path.Combine(W.Folder, "errorlog.txt")
        Assert.True(Wait.Until(Function() File.ReadAllText(strLog).Contains("disk full"), 10))
    End Sub
End Class
