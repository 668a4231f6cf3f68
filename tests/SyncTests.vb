Imports PriveTro

Partial Public Class ProgramTests
    <Fact>
    Public Sub J05_AutomaticSyncStartsOnABookmarkFileChange()
        AnswerNextDialog("OK")
        OnUI(Sub() mobContextMenu.MenuItems(MenuItems.AutoSync).PerformClick())
        Assert.True(Wait.Until(Function() gblnAutoSyncSelected AndAlso gintState = State.IDLE, 10))
        W.WriteFirefox(New String() {"Linux|https://kernel.org/", "News\Added|https://added.example/", "Opera Home|https://opera.example/", "Auto|https://auto.example/"})
        Assert.True(Wait.Until(Function() W.ServerURLs().Contains("https://auto.example/") AndAlso gintState = State.IDLE, 60))
        Assert.Contains("https://auto.example/", File.ReadAllText(W.OperaFile))
        AnswerNextDialog("OK")
        OnUI(Sub() mobContextMenu.MenuItems(MenuItems.AutoSync).PerformClick())
        Assert.True(Wait.Until(Function() Not gblnAutoSyncSelected, 10))
    End Sub

    <Fact>
    Public Sub J30_RestoreReplacesServerAndBrowsersWithTheBackup()
        Dim strBackup As String = Path.Combine(W.Folder, "backup.html")
        W.WriteFirefox(New String() {"Kept|https://kept.example/", "Old\Restored|https://restored.example/"}, strBackup)
        Dim dtStart As DateTime = Now
        AnswerNextDialog("Yes")
        AnswerNextDialog("Open", strBackup)
        OnUI(Sub() mobContextMenu.MenuItems(MenuItems.Tools).MenuItems(SubMenuItems.Restore).PerformClick())
        Assert.True(Wait.Until(Function() Synced(dtStart), 30))
        Assert.Equal(New String() {"https://kept.example/", "https://restored.example/"}, W.ServerURLs().OrderBy(Function(s) s).ToArray())
        Assert.DoesNotContain("https://kernel.org/", File.ReadAllText(W.FirefoxFile))
        Assert.Contains("https://restored.example/", File.ReadAllText(W.FirefoxFile))
        Assert.Contains("https://restored.example/", File.ReadAllText(W.OperaFile))
    End Sub
End Class
