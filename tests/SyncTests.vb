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
End Class
