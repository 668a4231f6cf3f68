Imports Microsoft.Win32
Imports PriveTro

''' <summary>
''' LoadFavorites reads each browser's own file format into its bookmark table; the writers and
''' the prefs.js reader keep to the same formats.
''' </summary>
Public Class BrowserFileTests
    ''' <summary>
    ''' Each call makes a new temp directory, so no two tests share files. It then writes two values
    ''' under the program's per-user registry key: the browser's Sync flag and its directory, where
    ''' the browser class under test looks for its files. CreateSubKey opens the key if it already
    ''' exists, and nothing here deletes it, so every test in the run sees the values seeded last.
    ''' </summary>
    Private Shared Function Seed(ByVal Browser As String) As String
        Dim strDir As String = Path.Combine(Path.GetTempPath(), "privetro-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(strDir)
        Dim reg As RegistryKey = Registry.CurrentUser.CreateSubKey("Software\NorvoVik\PriveTro")
        reg.SetValue("Sync" & Browser, "True")
        reg.SetValue(Browser & "Dir", strDir)
        Return strDir
    End Function

    <Fact>
    Public Sub FirefoxFileGivesKeysByFolderNameAndURL()
        Dim strDir As String = Seed("Firefox")
        ' The file has a top-level bookmark whose name holds an entity and is followed by a DD
        ' description line, a folder nested inside another (News\World), and a bookmark after both
        ' folders close, so the parser has to track nesting through each closing DL.
        File.WriteAllText(Path.Combine(strDir, "bookmarks.html"), "<!DOCTYPE NETSCAPE-Bookmark-file-1>" & vbLf & "<DL><p>" & vbLf & _
            "<DT><A HREF=""https://kernel.org/"" ADD_DATE=""1"">Linux &amp; more</A>" & vbLf & "<DD>the kernel" & vbLf & _
            "<DT><H3 ID=""rdf:1"">News</H3>" & vbLf & "<DL><p>" & vbLf & "<DT><H3 ADD_DATE=""1"">World</H3>" & vbLf & "<DL><p>" & vbLf & _
            "<DT><A HREF=""https://world.example/"">Daily</A>" & vbLf & "</DL><p>" & vbLf & "</DL><p>" & vbLf & _
            "<DT><A HREF=""https://after.example/"">After</A>" & vbLf & "</DL><p>" & vbLf)
        Dim objBrowser As New FFBrowser
        objBrowser.LoadFavorites()
        ' Keys are sorted ordinally so the expected order does not depend on hash table order: "N"
        ' (0x4E) sorts before "\" (0x5C), and "\After" sorts before "\Linux".
        Dim arrKeys = objBrowser.FFBookmarks.Keys.Cast(Of String)().OrderBy(Function(k) k, StringComparer.Ordinal).ToArray()
        Assert.Equal(New String() {"News\World\Dailyhttps://world.example/", "\Afterhttps://after.example/", "\Linux & morehttps://kernel.org/"}, arrKeys)
        Dim objBookmark As BMSBookmark = CType(objBrowser.FFBookmarks("\Linux & morehttps://kernel.org/"), BMSBookmark)
        Assert.IsType(Of FFBookmark)(objBookmark)
        ' Path holds only the folders, without the bookmark's own name.
        Assert.Equal("News\World", CType(objBrowser.FFBookmarks("News\World\Dailyhttps://world.example/"), BMSBookmark).Path)
    End Sub

    <Fact>
    Public Sub OperaPrefsGiveTheSOCKSHostOfItsOwnSettingOnly()
        Dim strDir As String = Seed("Opera")
        ' The hotlist holds only its header, so nothing but the preferences is exercised.
        File.WriteAllText(Path.Combine(strDir, "bookmarks.adr"), "Opera Hotlist version 2.0" & vbLf)
        ' Two keys start with "network.proxy.socks". The stored host must be "socks.example", not
        ' the "5" of socks_version, so the reader has to match the whole key name.
        File.WriteAllText(Path.Combine(strDir, "prefs.js"), "user_pref(""network.proxy.socks"", ""socks.example"");" & vbLf & _
            "user_pref(""network.proxy.socks_version"", 5);" & vbLf)
        Dim objBrowser As New OPBrowser
        objBrowser.GetPreferences()
        Assert.Equal("socks.example", Registry.CurrentUser.OpenSubKey("Software\NorvoVik\PriveTro").GetValue("SOCKSProxy"))
    End Sub

    <Fact>
    Public Sub IEFavoriteHeldOpenByAnotherWriterLoads()
        Dim strFile As String = Path.Combine(Path.GetTempPath(), "privetro-" & Guid.NewGuid().ToString("N") & ".url")
        File.WriteAllText(strFile, "[InternetShortcut]" & vbCrLf & "URL=https://kernel.org/" & vbCrLf)
        Dim objFavorite As New IEFavorite
        ' The open stream has ReadWrite access and shares Read only, so Load has to allow write
        ' sharing when it opens the file. The Using block holds that handle until Load has
        ' returned.
        Using fs As New FileStream(strFile, FileMode.Open, FileAccess.ReadWrite, FileShare.Read)
            objFavorite.Load(New FileInfo(strFile))
        End Using
        Assert.Equal("https://kernel.org/", objFavorite.Url)
    End Sub

    <Fact>
    Public Sub FirefoxWriterClosesTheAnchorOfABookmarkWithoutName()
        Dim tv As New TreeView
        For Each strName As String In {"", "After"}
            Dim objBookmark As New FFBookmark
            objBookmark.Name = strName
            objBookmark.URL = "https://" & strName & "x.example/"
            tv.Nodes.Add(strName).Tag = objBookmark
        Next
        Dim ms As New MemoryStream
        Dim sw As New StreamWriter(ms)
        Call New FFBrowser().WriteMenuNodes(tv.Nodes, sw)
        ' StreamWriter buffers its output and uses UTF-8 by default, so the text is flushed before
        ' the bytes are decoded the same way.
        sw.Flush()
        Assert.Contains("<A HREF=""https://x.example/""></A>" & vbCrLf, Text.Encoding.UTF8.GetString(ms.ToArray()))
    End Sub

    <Fact>
    Public Sub NetscapeWriteWithoutItsBookmarksFileFails()
        ' Seed leaves the directory empty, so there is no bookmarks file, and WriteFavorites is
        ' expected to report this by returning False.
        Seed("Netscape")
        Assert.False(New NSBrowser().WriteFavorites())
    End Sub

    <Fact>
    Public Sub FirefoxPrefsGiveTheProxyServers()
        Dim strDir As String = Seed("Firefox")
        File.WriteAllText(Path.Combine(strDir, "bookmarks.html"), "<DL><p>" & vbLf & "</DL><p>" & vbLf)
        ' Firefox keeps its prefs sorted: socks_remote_dns and socks_version follow the socks host
        File.WriteAllText(Path.Combine(strDir, "prefs.js"), "user_pref(""network.proxy.http"", ""proxy.example"");" & vbLf & _
            "user_pref(""network.proxy.http_port"", 3128);" & vbLf & "user_pref(""network.proxy.socks"", ""socks.example"");" & vbLf & _
            "user_pref(""network.proxy.socks_port"", 1080);" & vbLf & "user_pref(""network.proxy.socks_remote_dns"", true);" & vbLf & _
            "user_pref(""network.proxy.socks_version"", 5);" & vbLf)
        Assert.True(New FFBrowser().GetPreferences())
        Dim reg As RegistryKey = Registry.CurrentUser.OpenSubKey("Software\NorvoVik\PriveTro")
        ' Select keeps the order of the names, so each registry value lines up with its expected
        ' string. The ports come back as strings, and the socks_remote_dns and socks_version lines
        ' after socks_port leave the SOCKS host and port unchanged.
        Assert.Equal({"proxy.example", "3128", "socks.example", "1080"}, {"HTTPProxy", "HTTPProxyPort", "SOCKSProxy", "SOCKSProxyPort"}.Select(Function(k) CStr(reg.GetValue(k))))
    End Sub
End Class
