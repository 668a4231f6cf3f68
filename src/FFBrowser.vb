Imports System.IO
Imports Microsoft.Win32
Imports System.Web
Imports System.Text


Public Class FFBrowser
    Inherits BMSBrowser

    Private strInternalFile As String = GetFFInternalFile()
    Private strBookmarkFile As String = GetFFBookmarksFile()
    Private strAddBankFile As String = GetFFAddBankFile()
    Private strDeleteBankFile As String = GetFFDeleteBankFile()
    Public FFBookmarks As New Hashtable
    Public FFBookmarksTree As New Hashtable
    '--- bookmarks.html's own set, before the banks: the banks are the difference from it
    Private FFFileBookmarks As New Hashtable
    Public FFBookmarksTitle As String = ""
    Public WithEvents objFFWatcher As New clsFSW


    Private mstrPath As String = ""

    Private mBookmarksTitle As String = ""
    Private mBookmarksPageTitle As String = ""
    Private mBookmarksDocType As String = ""
    Private mBookmarksComment As String = ""
    Private mBookmarksMetaTag As String = ""
    Private mBookmarksLastModified As String = ""
    Private mBookmarksCurrentNodeID As String = ""
    Private mPersonalToolbarName As String = ""
    Private mPersonalToolbarModifiedDate As String = ""
    Private mPersonalToolbarAddDate As String = ""
    Private mPersonalToolbarID As String = ""
    Private mPersonalToolbarComments As String = ""
    Private mstrIndentation As String = ""
    Private AddStack As New Stack
    Private DeleteStack As New Stack
    Private Write As New FFWriteFile


    Property PersonalToolbarComments() As String
        Get
            Return mPersonalToolbarComments
        End Get
        Set(ByVal value As String)
            mPersonalToolbarComments = value
        End Set
    End Property

    Property PersonalToolbarName() As String
        Get
            Return mPersonalToolbarName
        End Get
        Set(ByVal value As String)
            mPersonalToolbarName = value
        End Set
    End Property

    Property PersonalToolbarModifiedDate() As String
        Get
            Return mPersonalToolbarModifiedDate
        End Get
        Set(ByVal value As String)
            mPersonalToolbarModifiedDate = value
        End Set
    End Property

    Property PersonalToolbarAddDate() As String
        Get
            Return mPersonalToolbarAddDate
        End Get
        Set(ByVal value As String)
            mPersonalToolbarAddDate = value
        End Set
    End Property

    Property PersonalToolbarID() As String
        Get
            Return mPersonalToolbarID
        End Get
        Set(ByVal value As String)
            mPersonalToolbarID = value
        End Set
    End Property

    Property BookmarksCurrentNodeID() As String
        Get
            Return mBookmarksCurrentNodeID
        End Get
        Set(ByVal value As String)
            mBookmarksCurrentNodeID = value
        End Set
    End Property

    Property BookmarksLastModified() As String
        Get
            Return mBookmarksLastModified
        End Get
        Set(ByVal value As String)
            mBookmarksLastModified = value
        End Set
    End Property

    Property BookmarksMetaTag() As String
        Get
            Return mBookmarksMetaTag
        End Get
        Set(ByVal value As String)
            mBookmarksMetaTag = value
        End Set
    End Property

    Property BookmarksComment() As String
        Get
            Return mBookmarksComment
        End Get
        Set(ByVal value As String)
            mBookmarksComment = value
        End Set
    End Property

    Property BookmarksDocumentType() As String
        Get
            Return mBookmarksDocType
        End Get
        Set(ByVal value As String)
            mBookmarksDocType = value
        End Set
    End Property

    Property BookmarksTitle() As String
        Get
            Return mBookmarksTitle
        End Get
        Set(ByVal value As String)
            mBookmarksTitle = value
        End Set
    End Property

    Property BookmarksPageTitle() As String
        Get
            Return mBookmarksPageTitle
        End Get
        Set(ByVal value As String)
            mBookmarksPageTitle = value
        End Set
    End Property

    Friend ReadOnly Property Directory() As String
        Get
            Return GetFFFavoritesDir()
        End Get
    End Property

    Friend ReadOnly Property Bookmarks() As Hashtable
        Get
            Return FFBookmarks
        End Get
    End Property

    Friend Function CreateWatch() As Boolean
        Try
            If System.IO.Directory.Exists(GetFFFavoritesDir) Then
                objFFWatcher.FolderToMonitor = GetFFFavoritesDir()
                objFFWatcher.IncludeSubfolders = False
                objFFWatcher.StopWatch()
                Return True
            Else
                Return False
            End If
        Catch exp As Exception
            Throw exp
        End Try
    End Function

    Friend Function DestroyWatch() As Boolean
        Try
            If objFFWatcher Is Nothing = False Then
                objFFWatcher = Nothing
                Return True
            Else

                Return False
            End If

        Catch exp As Exception
            Throw exp
        End Try

    End Function

    Friend Function StartWatch() As Boolean
        Try
            objFFWatcher.StartWatch()
            Return True
        Catch exp As Exception
            Throw exp
        End Try

    End Function

    Friend Function StopWatch() As Boolean
        Try
            objFFWatcher.StopWatch()
            Return True
        Catch exp As Exception
            Throw exp
        End Try

    End Function

    Private Function GetFFBookmarksFile() As String
        Try
            Return modTools.AddTrailing(GetFFFavoritesDir, "\"c) & "bookmarks.html"
        Catch exp As Exception
            Throw exp
        End Try

    End Function

    Private Function GetFFInternalFile() As String
        Try
            Return modTools.AddTrailing(GetFFFavoritesDir, "\"c) & "~bookmarks.bms"
        Catch exp As Exception
            Throw exp
        End Try

    End Function

    Private Function GetFFAddBankFile() As String
        Try
            Return modTools.AddTrailing(GetFFFavoritesDir, "\"c) & modTools.GetLastEmail() & ".bmsadd.xml"
        Catch exp As Exception
            Throw exp
        End Try

    End Function

    Private Function GetFFDeleteBankFile() As String
        Try
            Return modTools.AddTrailing(GetFFFavoritesDir, "\"c) & modTools.GetLastEmail() & ".bmsdelete.xml"
        Catch exp As Exception
            Throw exp
        End Try

    End Function

    Friend Sub FlushInternalFiles()
        Try
            If System.IO.File.Exists(strInternalFile) = True Then
                System.IO.File.Delete(strInternalFile)
            End If
            If System.IO.File.Exists(strAddBankFile) = True Then
                System.IO.File.Delete(strAddBankFile)
            End If
            If System.IO.File.Exists(strDeleteBankFile) = True Then
                System.IO.File.Delete(strDeleteBankFile)
            End If

            If modTools.IsRunning(modMain.BrowserType.Firefox) = True Then
                '--- standby
                TriggerImportBookmarksHTML()
                ExportBookmarksHTML()
            Else
                '--- is default?
                If modTools.GetDefaultBrowserType() <> modMain.BrowserType.Firefox Then
                    TriggerImportBookmarksHTML(True)

                End If
                ExportBookmarksHTML(True)

            End If
        Catch exp As Exception
            Throw exp
        End Try


    End Sub


    Friend Function GetFFFavoritesDir() As String
        'NB: The preference of another directory appears to be completely ignored by FireFox
        Try
            Dim dirs As New ArrayList
            Dim selection As String
            Dim iChecker As Integer
            Dim strTempPath As String = ""


            If String.Compare(CStr(modTools.GetRegistryKey("SyncFirefox")), "True") = 0 Then
                Try
                    If System.IO.File.Exists(modTools.GetRegistryKey("FirefoxDir") + "\bookmarks.html") = True And _
                    modTools.GetRegistryKey("FirefoxDir").ToString.Length > 0 Then
                        Return (modTools.GetRegistryKey("FirefoxDir").ToString)
                    End If
                Catch exp As Exception
                    '--- do nothing continue
                End Try

                mstrPath = Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) & "\Mozilla\Firefox\Profiles.ini"

                If System.IO.File.Exists(mstrPath) Then
                    Dim objFFIniFile As New IniFile(mstrPath)
                    iChecker = 0
                    While 1
                        Try
                            strTempPath = objFFIniFile.GetString("Profile" & Trim(Str(iChecker)), "Path", "")

                        Catch
                            Exit While
                        End Try

                        If strTempPath = "" Then Exit While
                        dirs.Add(strTempPath)
                        iChecker = iChecker + 1

                    End While


                    If dirs.Count = 1 Then
                        mstrPath = (System.Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) & "\Mozilla\Firefox\" & Replace(dirs(0), "/", "\"))
                        Return mstrPath

                    ElseIf dirs.Count > 1 Then
                        'Multiple Firefox profiles? Sigh.. this will be fun
                        Dim arr As ArrayList
                        Dim strSelected As String
                        selection = ""

                        strSelected = ""
                        arr = New ArrayList

                        strSelected = CStr(modTools.GetRegistryKey("FirefoxProfile"))
                        If strSelected = "" Then
                            '--- profile currently not selected!!
                            Dim strKey As String = ""

                            For Each strTempPath In dirs
                                frmProfiles.lvProfiles.Items.Add(strTempPath)
                            Next

                            strKey = frmProfiles.GetSelection()
                            frmProfiles.Close()

                            For Each strTempPath In dirs
                                If String.Compare(strTempPath, strKey) = 0 Then
                                    modTools.SetRegistryKey("FirefoxProfile", strTempPath)
                                    Exit For
                                End If

                            Next

                            selection = strTempPath

                        Else
                            selection = strSelected

                        End If

                        mstrPath = (Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) & "\Mozilla\Firefox\" & Replace(selection, "/", "\"))
                        Return mstrPath
                    Else

                        Return ""
                    End If

                Else
                    Return ""
                End If
            End If

            Return ""
        Catch ex As FileNotFoundException
            Return ""
        Catch ex As Exception
            Return ""
        End Try

    End Function

    Friend Function GetPreferences() As Boolean
        Dim dirs As New ArrayList
        Dim line As String
        Dim reader As StreamReader = Nothing
        Dim ftpprox As String = ""
        Dim ftpproxport As String = ""
        Dim httpprox As String = ""
        Dim httpproxport As String = ""
        Dim socksprox As String = ""
        Dim socksproxport As String = ""
        Dim sslprox As String = ""
        Dim sslproxport As String = ""
        Dim ftproxstart As Integer
        Dim ftproxportstart As Integer
        Dim httproxstart As Integer
        Dim httproxportstart As Integer
        Dim socksproxstart As Integer
        Dim socksproxportstart As Integer
        Dim sslproxstart As Integer
        Dim sslproxportstart As Integer
        Dim firefoxdefdir As String

        firefoxdefdir = GetFFFavoritesDir()

        Try
            Dim FF_prefs As String = modTools.AddTrailing(firefoxdefdir, "\"c) & "prefs.js"
            reader = System.IO.File.OpenText(FF_prefs)

            If reader.BaseStream.Length > 0 Then
                While reader.Peek <> -1
                    line = Trim(reader.ReadLine())
                    If line.IndexOf("network.proxy.ftp_port") > 0 Then ftproxportstart = line.IndexOf("network.proxy.ftp_port") + "network.proxy.ftp_port"", ".Length
                    If line.IndexOf("network.proxy.ftp") > 0 And (line.IndexOf("network.proxy.ftp_port") = -1) Then ftproxstart = line.IndexOf("network.proxy.ftp") + "network.proxy.ftp"", """.Length
                    If line.IndexOf("network.proxy.http_port") > 0 Then httproxportstart = line.IndexOf("network.proxy.http_port") + "network.proxy.http_port"", ".Length
                    If line.IndexOf("network.proxy.http") > 0 And (line.IndexOf("network.proxy.http_port") = -1) Then httproxstart = line.IndexOf("network.proxy.http") + "network.proxy.http"", """.Length
                    If line.IndexOf("network.proxy.socks_port") > 0 Then socksproxportstart = line.IndexOf("network.proxy.socks_port") + "network.proxy.socks_port"", ".Length
                    If line.IndexOf("network.proxy.socks""") > 0 And (line.IndexOf("network.proxy.socks_port") = -1) Then socksproxstart = line.IndexOf("network.proxy.socks") + "network.proxy.socks"", """.Length
                    If line.IndexOf("network.proxy.ssl_port") > 0 Then sslproxportstart = line.IndexOf("network.proxy.ssl_port") + "network.proxy.ssl_port"", ".Length
                    If line.IndexOf("network.proxy.ssl") > 0 And (line.IndexOf("network.proxy.ssl_port") = -1) Then sslproxstart = line.IndexOf("network.proxy.ssl") + "network.proxy.ssl"", """.Length

                    If ftproxstart > 0 Then ftpprox = line.Substring(ftproxstart, line.IndexOf("""", ftproxstart) - ftproxstart)

                    If ftproxportstart > 0 Then ftpproxport = line.Substring(ftproxportstart, line.IndexOf(")", ftproxportstart) - ftproxportstart)
                    If httproxstart > 0 Then httpprox = line.Substring(httproxstart, line.IndexOf("""", httproxstart) - httproxstart)

                    If httproxportstart > 0 Then httpproxport = line.Substring(httproxportstart, line.IndexOf(")", httproxportstart) - httproxportstart)
                    If socksproxstart > 0 Then socksprox = line.Substring(socksproxstart, line.IndexOf("""", socksproxstart) - socksproxstart)

                    If socksproxportstart > 0 Then socksproxport = line.Substring(socksproxportstart, line.IndexOf(")", socksproxportstart) - socksproxportstart)
                    If sslproxstart > 0 Then sslprox = line.Substring(sslproxstart, line.IndexOf("""", sslproxstart) - sslproxstart)

                    If sslproxportstart > 0 Then sslproxport = line.Substring(sslproxportstart, line.IndexOf(")", sslproxportstart) - sslproxportstart)
                    If Not ftpprox = "" Then
                        modTools.SetRegistryKey("FTPProxy", ftpprox)
                        ftpprox = ""
                        ftproxstart = 0
                    End If
                    If Not ftpproxport = "" Then
                        modTools.SetRegistryKey("FTPProxyPort", ftpproxport)
                        ftpproxport = ""
                        ftproxportstart = 0
                    End If
                    If Not httpprox = "" Then
                        modTools.SetRegistryKey("HTTPProxy", httpprox)
                        httpprox = ""
                        httproxstart = 0
                    End If
                    If Not httpproxport = "" Then
                        modTools.SetRegistryKey("HTTPProxyPort", httpproxport)
                        httpproxport = ""
                        httproxportstart = 0
                    End If
                    If Not socksprox = "" Then
                        modTools.SetRegistryKey("SOCKSProxy", socksprox)
                        socksprox = ""
                        socksproxstart = 0
                    End If
                    If Not socksproxport = "" Then
                        modTools.SetRegistryKey("SOCKSProxyPort", socksproxport)
                        socksproxport = ""
                        socksproxportstart = 0
                    End If
                    If Not sslprox = "" Then
                        modTools.SetRegistryKey("SSLProxy", sslprox)
                        sslprox = ""
                        sslproxstart = 0
                    End If
                    If Not sslproxport = "" Then
                        modTools.SetRegistryKey("SSLProxyPort", sslproxport)
                        sslproxport = ""
                        sslproxportstart = 0
                    End If
                End While
            End If

            If Not reader Is Nothing Then
                reader.Close()
            End If

            Return True

        Catch exp As FileLoadException
            Return False
        Catch exp As System.IO.FileNotFoundException
            Return False

        Catch exp As Exception
            modTools.LogIT("Problem reading proxy settings from 'prefs.js'", System.Diagnostics.EventLogEntryType.Warning)
            Return False
        Finally

        End Try
    End Function

    'purpose:  To load in all bookmarks of the Firefox profile (bookmarks.html) into
    '                the RAM based working set, then apply the add/delete banks
    'parameters: none
    'returns:  None
    Public Sub LoadFavorites()
        Dim reader As StreamReader = Nothing
        Dim oFF As FFBookmark
        Dim strKey As String
        Dim strFile As String = GetFFBookmarksFile()

        Try
            If System.IO.File.Exists(strFile) = False Then
                modTools.LogIT(My.Resources.Language.FirefoxBookmarksHTMLFoundMissing & " - " & strFile, System.Diagnostics.EventLogEntryType.Warning)
                Exit Sub
            End If
            reader = System.IO.File.OpenText(strFile)
            modMain.gstrStatus = My.Resources.Language.LoadingFFFavorites
            '--- cleared only once the file is open: a file that cannot be read keeps the previous set
            FFBookmarks.Clear()
            FFBookmarksTree.Clear()

            While reader.Peek <> -1
                '--- Parseline keeps the folder stack, fills FFBookmarksTree and the <DD> comments
                oFF = Parseline(Trim(reader.ReadLine()))
                If Not oFF Is Nothing AndAlso Not oFF.Name Is Nothing AndAlso Not oFF.URL Is Nothing Then
                    If oFF.Path = "" Then oFF.Path = "\"
                    strKey = modTools.AddTrailing(oFF.Path, "\"c) & oFF.Name & oFF.URL
                    If FFBookmarks.ContainsKey(strKey) = False Then FFBookmarks.Add(strKey, oFF)
                End If
            End While
            reader.Close()
            FFFileBookmarks = CType(FFBookmarks.Clone(), Hashtable)

            '--- changes written while Firefox was running wait in the banks
            If System.IO.File.Exists(GetFFAddBankFile()) And System.IO.File.Exists(GetFFDeleteBankFile()) Then
                Dim objBanker As New BMSPersist()
                objBanker.DeSerializeAddDelete(GetFFFavoritesDir())
                ApplyBank()
            End If
        Catch exp As Exception
            modTools.LogIT("FFBrowser.LoadFavorites - " & exp.ToString(), System.Diagnostics.EventLogEntryType.Warning)
        Finally
            If Not reader Is Nothing Then reader.Close()
        End Try
    End Sub

    Friend Function WriteFavorites() As Boolean
        Dim writestream As StreamWriter = Nothing
        Dim title As String
        Dim entry As Integer
        Dim count As Integer
        Dim oBanker As BMSBookmark
        Dim mobTable As SortedList
        Dim objBanker As BMSPersist
        Dim strBackupFile As String


        Try


            modMain.gstrStatus = My.Resources.Language.WritingFirefoxBookmarks
            If modTools.IsRunning(modMain.BrowserType.Firefox) = True Then
                If modMain.gintSyncTriggeredBy <> modMain.BrowserType.Firefox Then
                    Try
                        writestream = System.IO.File.CreateText(strInternalFile)
                    Catch exp As Exception
                        modTools.LogIT("FFBrowser.WriteFavorites.CreateInternalFile - " & exp.ToString(), System.Diagnostics.EventLogEntryType.Warning)
                    End Try

                    modMain.garrIsBrowserCurrent(modMain.BrowserType.Firefox) = False
                    If modTools.GetDefaultBrowserType() <> modMain.BrowserType.Firefox Then
                        TriggerImportBookmarksHTML(True)
                    End If

                    ExportBookmarksHTML()

                Else
                    If System.IO.File.Exists(strInternalFile) = True Then
                        Try
                            System.IO.File.Delete(strInternalFile)
                            writestream = System.IO.File.CreateText(strInternalFile)
                            modMain.garrIsBrowserCurrent(modMain.BrowserType.Firefox) = False
                        Catch exp As Exception
                            modTools.LogIT("FFBrowser.WriteFavorites.ReCreateInternalFile - " & exp.ToString(), System.Diagnostics.EventLogEntryType.Warning)
                        End Try

                        ExportBookmarksHTML(True)

                    Else
                        modMain.garrIsBrowserCurrent(modMain.BrowserType.Firefox) = True
                        Return True
                    End If

                End If
            Else
                If modMain.gintSyncTriggeredBy <> modMain.BrowserType.Firefox Then
                    Try
                        If System.IO.File.Exists(strBookmarkFile) Then
                            System.IO.File.Copy(strBookmarkFile, strBookmarkFile & ".bms.bak", True)
                            writestream = System.IO.File.CreateText(strBookmarkFile & ".bms.tmp")
                        Else
                            Exit Function
                        End If

                    Catch exp As Exception
                        modTools.LogIT("FFBrowser.WriteFavorites.BackupInternalFile - " & exp.ToString(), System.Diagnostics.EventLogEntryType.Warning)
                    End Try

                    If modTools.GetDefaultBrowserType() <> modMain.BrowserType.Firefox Then
                        TriggerImportBookmarksHTML(True)
                    End If

                Else
                    Try
                        If System.IO.File.Exists(strInternalFile) = True Then
                            If System.IO.File.Exists(strBookmarkFile) Then
                                System.IO.File.Copy(strBookmarkFile, strBookmarkFile & ".bms.bak", True)
                                System.IO.File.Copy(strInternalFile, strBookmarkFile, True)
                            Else
                                System.IO.File.Copy(strInternalFile, strBookmarkFile)
                            End If

                            System.IO.File.Delete(strInternalFile)
                            objBanker = New BMSPersist()
                            objBanker.FlushAddDeleteBanks(modMain.mobFFBrowser.GetFFFavoritesDir())
                            modMain.garrIsBrowserCurrent(modMain.BrowserType.Firefox) = True
                            Return True
                        Else
                            Return True
                        End If

                    Catch exp As Exception
                        modTools.LogIT("FFBrowser.WriteFavorites.MoveToInternalFile - " & exp.ToString(), System.Diagnostics.EventLogEntryType.Warning)
                    End Try

                End If

            End If


            If gblnWriteXBELControlFile Then ControlFile.Write(FFBookmarks, modMain.BrowserType.Firefox)

            writestream.WriteLine("<!DOCTYPE " & modMain.mobFFBrowser.BookmarksDocumentType.ToString & ">")
            title = "<!-- This file was automatically generated by PriveTro." & vbCrLf _
                            & "     It will be read and overwritten." & vbCrLf _
                            & "     DO NOT EDIT! -->"

            writestream.WriteLine(title)
            writestream.WriteLine("<META " & modMain.mobFFBrowser.BookmarksMetaTag.ToString & ">")
            writestream.WriteLine("<TITLE>" & modMain.mobFFBrowser.BookmarksPageTitle.ToString & "</TITLE>")
            writestream.WriteLine("<H1 LAST_MODIFIED=""" & modMain.mobFFBrowser.BookmarksLastModified.ToString & """>" & modMain.mobFFBrowser.BookmarksPageTitle.ToString & "</H1>" & vbCrLf)

            '--- gain a reference to the TreeView.
            count = BookTree.tvPopup.GetNodeCount(False)

            If count > 0 Then
                oBanker = New BMSBookmark
                mobTable = New SortedList

                WriteAllMenuNodes(BookTree.tvPopup.Nodes, writestream)
            Else
                modTools.LogIT("Internal master Bookmark table is empty, Firefox write failed", System.Diagnostics.EventLogEntryType.Warning)
                Return False
            End If


            writestream.Close()
            If modTools.IsRunning(modMain.BrowserType.Firefox) <> True Then
                If modMain.gintSyncTriggeredBy <> modMain.BrowserType.Firefox Then
                    '--- replace existing bookmarks file
                    System.IO.File.Copy(strBookmarkFile & ".bms.tmp", strBookmarkFile, True)
                    System.IO.File.Delete(strBookmarkFile & ".bms.tmp")
                    modMain.garrIsBrowserCurrent(modMain.BrowserType.Firefox) = True
                    '--- the file holds the whole set now: the banks are spent
                    objBanker = New BMSPersist()
                    objBanker.FlushAddDeleteBanks(modMain.mobFFBrowser.GetFFFavoritesDir())
                End If

            Else
                '--- bank what bookmarks.html lacks of the set written and what it holds beyond it
                modMain.Synchronizer.DiffBookmarkSets(FFFileBookmarks, modMain.TokenState.BROWSERSTALE)
                objBanker = New BMSPersist()
                objBanker.SerializeAddDelete(modMain.mobFFBrowser.GetFFFavoritesDir())

            End If

            If Not writestream Is Nothing Then
                writestream.Close()
                writestream = Nothing
            End If

            Return True
        Catch exp As IO.IOException
            Return False
        Catch exc As Exception
            Return False
        Finally
            If writestream IsNot Nothing Then writestream.Close()
        End Try
    End Function


    Friend Sub WriteAllMenuNodes(ByVal Nodes As TreeNodeCollection, ByVal oWrite As StreamWriter)
        Dim ndx As TreeNode

        Try
            For Each ndx In Nodes
                If ndx.Nodes.Count > 0 AndAlso _
                           String.Compare(ndx.Text, "Favorites") = 0 Then
                    '-- start the tick tock and writting here
                    WriteMenuNodes(ndx.Nodes, oWrite)
                End If
            Next

            Return

        Catch excp As Exception
            Throw
        End Try

    End Sub

    Friend Sub WriteMenuNodes(ByVal Nodes As TreeNodeCollection, ByVal owrite As StreamWriter)
        Dim buffer As Array
        Dim pathKey As String
        Dim Fav As BMSBookmark
        Dim ndx As TreeNode
        Dim strTemp As String
        Dim strID As String
        Const spacer As String = ""

        Try

            owrite.Write(Write.OpenList())

            For Each ndx In Nodes
                Fav = New BMSBookmark

                If Not ndx.Tag Is Nothing Then
                    Fav = DirectCast(ndx.Tag, BMSBookmark)
                    If Fav.URL <> "" Then
                        buffer = Microsoft.VisualBasic.Split(ndx.FullPath, "\")

                        pathKey = DeleteLeading(ndx.FullPath.Remove(0, buffer(0).length), "\"c)
                        If InStr(pathKey, "\") = 0 Then pathKey = "\" & pathKey '--- root bookmarks are keyed "\" & Name & URL

                        'NB: FF bookmark are stored as: pathKey + URL

                        If FFBookmarks.ContainsKey(pathKey & Fav.URL) Then
                            Fav = DirectCast(FFBookmarks.Item(pathKey & Fav.URL), BMSBookmark)
                        End If

                        owrite.Write(Write.OpenTerm() & "<A HREF=""" & Fav.URL & """")


                        If Fav.ShortcutURL <> "" Then owrite.Write(" SHORTCUTURL=""" & Fav.ShortcutURL & """")

                        If Fav.Icon <> "" Then owrite.Write(" ICON=""" & Fav.Icon & """")
                        If Fav.LastModified <> "" Then owrite.Write(" LAST_MODIFIED=""" & Fav.LastModified & """")
                        If Fav.LastVisit <> "" Then owrite.Write(" LAST_VISIT=""" & Fav.LastVisit & """")
                        If Fav.CharSet <> "" Then owrite.Write(" LAST_CHARSET=""" & Fav.CharSet & """")
                        If Fav.FeedURL <> "" Then owrite.Write(" FEEDURL=""" & Fav.FeedURL & """")
                        If Fav.ID <> "" Then owrite.Write(" ID=""" & Fav.ID & """")
                        owrite.Write(">" & HttpUtility.HtmlEncode(Fav.Name) & "</A>" & vbCrLf)
                        If Fav.Comment <> "" Then owrite.WriteLine("<DD>" & Fav.Comment)

                    Else
                        owrite.Write(Write.OpenTerm())
                        owrite.Write(ndx.Text)

                    End If
                Else
                    '--- normal context menu folders
                    owrite.Write(Write.OpenTerm())

                    If String.Compare(modMain.mobFFBrowser.mPersonalToolbarName, ndx.Text) = 0 Then
                        owrite.Write("<H3")
                        If modMain.mobFFBrowser.PersonalToolbarAddDate IsNot "" Then
                            owrite.Write(" ADD_DATE=""" & modMain.mobFFBrowser.mPersonalToolbarAddDate & """")
                        End If

                        If modMain.mobFFBrowser.PersonalToolbarModifiedDate IsNot "" Then
                            owrite.Write(" LAST_MODIFIED=""" & modMain.mobFFBrowser.mPersonalToolbarModifiedDate & """")
                        End If
                        owrite.Write(" PERSONAL_TOOLBAR_FOLDER=""true""")
                        If modMain.mobFFBrowser.PersonalToolbarID IsNot "" Then
                            owrite.Write(" ID=""" & modMain.mobFFBrowser.mPersonalToolbarID & """")
                        End If

                        owrite.Write(">" & HttpUtility.HtmlEncode(ndx.Text) & "</H3>" & vbCrLf)
                        If modMain.mobFFBrowser.PersonalToolbarComments IsNot "" Then owrite.WriteLine("<DD>" & modMain.mobFFBrowser.PersonalToolbarComments.ToString())

                    Else
                        strID = "rdf:#$" & BMSEncrypt.GetUniqueID()
                        owrite.Write("<H3 ID=""" & strID & """>" & HttpUtility.HtmlEncode(ndx.Text) & "</H3>" & vbCrLf)
                    End If

                    WriteMenuNodes(ndx.Nodes, owrite)
                End If
            Next

            owrite.Write(Write.CloseList())

        Catch excp As Exception
            Throw
        End Try


    End Sub


    Private Function Parseline(ByVal Line As String) As FFBookmark
        Static oParseStack As New Stack
        Static strComment As String
        Static strCurrentNodeID As String
        Const s_DL As String = "<DL>"
        Const s_DT As String = "<DT>"
        Const s_H As String = "<H"
        Const s_Meta As String = "<META "
        Const s_DTCLOSE As String = "</DT>"
        Const s_DLCLOSE As String = "</DL>"
        Const s_DD As String = "<DD>"
        Const s_A As String = "<A HREF="
        Const s_T As String = "<TITLE>"
        Const s_H1A As String = "<H1 LAST_MODIFIED="
        Const s_H1B As String = "<H1>"
        Const s_DOCTYPE As String = "<!DOCTYPE "
        Const s_COMMENT As String = "<!--"
        Const s_H1 As String = "<H1 "
        Const s_personaltoolbar As String = "PERSONAL_TOOLBAR_FOLDER="

        Dim iStartPos As Integer
        Dim mFF As New FFBookmark
        Dim intEnd As Integer
        Dim intfeed As Integer
        Dim inticon As Integer
        Dim intcharset As Integer
        Dim intpath As Integer
        Dim strType As String
        Dim intname As Integer
        Dim inthtml As Integer
        Dim intid As Integer
        Dim intstart As Integer
        Dim intmodified As Integer
        Dim intvisited As Integer
        Dim intpersonal As Integer
        Dim intlink As Integer
        Dim intshortcut As Integer
        Dim buffer As Array
        Dim strTag As String
        Dim strTest As String
        Dim strPath As String = ""
        Dim strTemp As String
        Dim strFFTitle As String
        Dim strFFID As String
        Dim strFFPath As String


        Try
            If Line.Length > 0 Then
                strTag = Line.Substring(0, 4)
            Else
                strTag = ""
            End If

            Select Case strTag
                Case s_DL
                    strTest = "ID="
                    iStartPos = Line.IndexOf(strTest)
                    If iStartPos <> -1 Then
                        strTemp = Line.Substring(iStartPos + strTest.Length)
                    End If

                Case s_DT

                    '--- work out if we are dealing with an Anchor or just a H type node (link or Folder)
                    strTest = s_A
                    iStartPos = Line.IndexOf(strTest)

                    If iStartPos <> -1 Then
                        If Line.Contains("place:sort") = True Or Line.Contains("place:folder") = True Then
                            Exit Select
                        End If

                        '--- assume that DT followed by A is a link (no sub procesing)
                        If Line.IndexOf(" ID=") > 0 Then intid = Line.IndexOf(" ID=") + " ID=""".Length
                        If Line.IndexOf("A HREF=") > 0 Then intlink = Line.IndexOf("A HREF=") + "A HREF=""".Length
                        If Line.IndexOf("LAST_CHARSET=") > 0 Then intcharset = Line.IndexOf("LAST_CHARSET=") + "LAST_CHARSET=""".Length
                        If Line.IndexOf("LAST_VISIT=") > 0 Then intvisited = Line.IndexOf("LAST_VISIT=") + "LAST_VISIT=""".Length
                        If Line.IndexOf("LAST_MODIFIED=") > 0 Then intmodified = Line.IndexOf("LAST_MODIFIED=") + "LAST_MODIFIED=""".Length
                        If Line.IndexOf("ICON=") > 0 Then inticon = Line.IndexOf("ICON=") + "ICON=""".Length
                        If Line.IndexOf("FEEDURL=") > 0 Then intfeed = Line.IndexOf("FEEDURL=") + "FEEDURL=""".Length
                        If Line.IndexOf("SHORTCUTURL=") > 0 Then intshortcut = Line.IndexOf("SHORTCUTURL=") + "SHORTCUTURL=""".Length
                        intname = Line.IndexOf(""">") + 2

                        strFFTitle = HttpUtility.HtmlDecode(Line.Substring(intname, Line.IndexOf("</A>", intname) - intname))
                        mFF.Name = strFFTitle
                        If intid > 0 Then mFF.ID = Line.Substring(intid, Line.IndexOf("""", intid) - intid)
                        mFF.URL = Line.Substring(intlink, Line.IndexOf("""", intlink) - intlink)

                        If intshortcut > 0 Then mFF.ShortcutURL = Line.Substring(intshortcut, Line.IndexOf("""", intshortcut) - intshortcut)
                        If intfeed > 0 Then mFF.FeedURL = Line.Substring(intfeed, Line.IndexOf("""", intfeed) - intfeed)
                        If inticon > 0 Then mFF.Icon = Line.Substring(inticon, Line.IndexOf("""", inticon) - inticon)
                        If intcharset > 0 Then mFF.CharSet = Line.Substring(intcharset, Line.IndexOf("""", intcharset) - intcharset)
                        If intvisited > 0 Then mFF.LastVisit = Line.Substring(intvisited, Line.IndexOf("""", intvisited) - intvisited)
                        If intmodified > 0 Then mFF.LastModified = Line.Substring(intmodified, Line.IndexOf("""", intmodified) - intmodified)

                        '--- parse the path for trees etc
                        buffer = oParseStack.ToArray
                        System.Array.Reverse(buffer)

                        For Each strTemp In buffer
                            strPath = strPath & strTemp & "\"
                        Next
                        '-- truncate last \
                        strPath = DeleteTrailing(strPath, "\"c)
                        mFF.Path = HttpUtility.HtmlDecode(strPath)

                        If String.Compare(strPath, "") = 0 Then strPath = "\"

                        strCurrentNodeID = modTools.AddTrailing(strPath, "\"c) & mFF.Name & mFF.URL
                    End If
                    '--- work out if we are dealing with an Anchor or just a H type node (link or Folder)
                    strTest = s_H
                    iStartPos = Line.IndexOf(strTest)


                    If iStartPos <> -1 Then
                        If Line.IndexOf("<H") > 0 Then inthtml = Line.IndexOf("<H") + 1
                        If Line.IndexOf("</H") > 0 Then intend = Line.IndexOf("</H") + 2
                        If Line.IndexOf(" ID=") > 0 Then intid = Line.IndexOf(" ID=") + " ID=""".Length
                        If Line.IndexOf("LAST_MODIFIED=") > 0 Then intmodified = Line.IndexOf("LAST_MODIFIED=") + "LAST_MODIFIED=""".Length
                        If Line.IndexOf("ADD_DATE=") > 0 Then intstart = Line.IndexOf("ADD_DATE=") + "ADD_DATE=""".Length
                        If Line.IndexOf("LAST_MODIFIED=") > 0 Then intmodified = Line.IndexOf("LAST_MODIFIED=") + "LAST_MODIFIED=""".Length
                        If Line.IndexOf("PERSONAL_TOOLBAR_FOLDER=") > 0 Then intpersonal = Line.IndexOf("PERSONAL_TOOLBAR_FOLDER=") + "PERSONAL_TOOLBAR_FOLDER=""".Length
                        If Line.IndexOf(""">") > 0 Then intname = Line.IndexOf(""">") + """>".Length
                        If inthtml > 0 Then strType = Line.Substring(inthtml, Line.IndexOf(" ", inthtml) - inthtml)

                        If intpersonal > 0 Then
                            mFF.IsPersonalFolder = HttpUtility.HtmlDecode(modTools.RemoveQuotes(Line.Substring(intpersonal, 5)))
                        End If

                        If String.Compare(mFF.IsPersonalFolder, "true") = 0 Then
                            If intstart > 0 Then modMain.mobFFBrowser.PersonalToolbarAddDate = HttpUtility.HtmlDecode(Line.Substring(intstart, 10))
                            If intmodified > 0 Then modMain.mobFFBrowser.PersonalToolbarModifiedDate = HttpUtility.HtmlDecode(Line.Substring(intmodified, 10))
                            If intid > 0 Then modMain.mobFFBrowser.PersonalToolbarID = HttpUtility.HtmlDecode(Line.Substring(intid, 12))
                            If intname > 0 Then modMain.mobFFBrowser.PersonalToolbarName = HttpUtility.HtmlDecode(Line.Substring(intname, Line.Length - intname - 5))
                        End If

                        strPath = HttpUtility.HtmlDecode(Line.Substring(intname, Line.IndexOf("</H", intname) - intname))
                        strFFPath = modTools.AddTrailing(strPath, "\"c) & mFF.Name & mFF.URL & strCurrentNodeID

                        If Not FFBookmarksTree.ContainsKey(strFFPath) Then
                            '--- avoid duplicate dictionary entries 
                            FFBookmarksTree.Add(strFFPath, strPath)
                            strCurrentNodeID = strFFPath
                            oParseStack.Push(strPath)
                        End If
                    End If

                Case "<!DO" '"<!DOCTYPE "
                    strTest = s_DOCTYPE
                    iStartPos = Line.IndexOf(strTest)
                    If iStartPos <> -1 Then
                        strTemp = modTools.DeleteTrailing(Line.Substring(iStartPos + strTest.Length), ">"c)
                        modMain.mobFFBrowser.BookmarksDocumentType = strTemp
                    End If
                Case "<!--"
                    'Do Nothing
                Case "<MET"
                    strTest = s_Meta
                    iStartPos = Line.IndexOf(strTest)
                    If iStartPos <> -1 Then
                        strTemp = modTools.DeleteTrailing(Line.Substring(iStartPos + strTest.Length), ">"c)
                        modMain.mobFFBrowser.BookmarksMetaTag = strTemp
                    End If

                Case "</DL"
                    If oParseStack.Count > 0 Then oParseStack.Pop()

                Case "</DT"
                    If oParseStack.Count > 0 Then oParseStack.Pop()

                Case "<DD>"
                    strComment = Line.Substring("<DD>".Length, Line.Length - "<DD>".Length)

                    '--- assume it links to the last title 
                    If modMain.mobFFBrowser.FFBookmarks.ContainsKey(strCurrentNodeID) = True Then
                        modMain.mobFFBrowser.FFBookmarks.Item(strCurrentNodeID).Comment = strComment

                    Else
                        If String.Compare(modMain.mobFFBrowser.PersonalToolbarID, strCurrentNodeID) = 0 Then
                            modMain.mobFFBrowser.PersonalToolbarComments = strComment
                        End If

                    End If

                Case "<TIT" '"<TITLE>"
                    strTest = s_T
                    iStartPos = Line.IndexOf(strTest)
                    If iStartPos <> -1 Then
                        strTemp = Line.Substring(iStartPos + strTest.Length, Line.Length - (2 * strTest.Length + 1))
                        modMain.mobFFBrowser.BookmarksPageTitle = strTemp
                    End If

                Case "<H1 "
                    'do nothing

                Case "<H1>"

                    strTest = s_H1A
                    iStartPos = Line.IndexOf(strTest)
                    If iStartPos <> -1 And iStartPos > 0 Then
                        strTemp = Line.Substring(iStartPos + strTest.Length + 1, 10)
                        modMain.mobFFBrowser.BookmarksLastModified = strTemp
                    Else
                        modMain.mobFFBrowser.BookmarksLastModified = ""
                    End If
            End Select
            Return mFF

        Catch excp As ArgumentOutOfRangeException
        Catch exp As Exception

        End Try

        Return mFF
    End Function

    Private Sub ApplyBank()
        Dim entry As DictionaryEntry
        Dim obj As Object

        Try

            '--- Apply deletes
            For Each obj In mobDeleteBank
                entry = obj
                If FFBookmarks.ContainsKey(entry.Key) = True Then
                    FFBookmarks.Remove(entry.Key)
                End If
            Next

            '--- Apply Adds
            For Each obj In mobAddBank
                entry = obj
                If FFBookmarks.ContainsKey(entry.Key) = False Then
                    FFBookmarks.Add(entry.Key, entry.Value)
                End If

            Next

        Catch exp As Exception
            'do nothing
        End Try

    End Sub

    Private Sub objFFWatcher_FileChanged(ByVal FullPath As String) Handles objFFWatcher.FileChanged
        Dim FF As String
        Dim intCompare As Integer
        Dim message As String
        Try
            Dim ff_file As String = ""

            If gblnAutoSyncSelected = True Then
                ff_file = GetFFBookmarksFile()

                intCompare = String.Compare(FullPath, ff_file)
                If intCompare = 0 Then
                    '--- checks for the file being updated more than once before import?
                    Select Case gintState
                        Case State.IDLE
                            modMain.mobFFBrowser.StopWatch()
                            gintSyncTriggeredBy = BrowserType.Firefox
                            gintState = State.SYNC
                            ConfigTimers()
                        Case Else

                            ConfigTimers()
                    End Select

                End If

            Else
                '--- assume manual sync
                gstrStatus = My.Resources.Language.AutoSyncInManual
                mobNotifyIcon.Icon = GetEmbeddedIcon("PriveTro.SyncStale.ico")
                mobNotifyIcon.Text = My.Resources.Language.SynchronizationNeededDoubleClickToSynchronize
            End If

        Catch exc As Exception
            'do nothing
        End Try

    End Sub

    Friend Function TriggerImportBookmarksHTML(Optional ByVal enableImport As Boolean = False) As Boolean
        Dim reader As StreamReader = Nothing
        Dim writer As StreamWriter = Nothing
        Dim buffer As New ArrayList
        Dim line As String = ""
        Dim blnFound As Boolean = False

        Dim firefoxdefdir As String = GetFFFavoritesDir()
        Dim FF_prefs As String
        Dim FF_prefs_tmp As String

        Try
            FF_prefs = modTools.AddTrailing(firefoxdefdir, "\"c) & "prefs.js"
            FF_prefs_tmp = modTools.AddTrailing(firefoxdefdir, "\"c) & "prefs.js.bms"
            reader = System.IO.File.OpenText(FF_prefs)
            If System.IO.File.Exists(FF_prefs_tmp) Then
                Try
                    System.IO.File.Delete(FF_prefs_tmp)
                    writer = System.IO.File.CreateText(FF_prefs_tmp)
                Catch exp As Exception
                    modTools.LogIT("FFBrowser.TriggerImportBookmarksHTML - " & exp.ToString(), System.Diagnostics.EventLogEntryType.Warning)
                End Try
            Else

                Try
                    writer = System.IO.File.CreateText(FF_prefs_tmp)
                Catch exp As Exception
                    modTools.LogIT("FFBrowser.TriggerImportBookmarksHTML - " & exp.ToString(), System.Diagnostics.EventLogEntryType.Warning)
                End Try
            End If


            If reader.BaseStream.Length > 0 Then
                While reader.Peek <> -1
                    line = Trim(reader.ReadLine())
                    If enableImport = True Then
                        If line.Contains("user_pref(""browser.places.importBookmarksHTML") Then
                            line = "user_pref(""browser.places.importBookmarksHTML"", true);"
                            blnFound = True
                        End If

                    Else
                        If line.Contains("user_pref(""browser.places.importBookmarksHTML") Then
                            line = "user_pref(""browser.places.importBookmarksHTML"", false);"
                            blnFound = True
                        End If
                    End If

                    writer.WriteLine(line)
                End While
            End If

            If blnFound = False Then
                If enableImport = True Then
                    line = "user_pref(""browser.places.importBookmarksHTML"", true);"
                Else
                    line = "user_pref(""browser.places.importBookmarksHTML"", false);"

                End If

                writer.WriteLine(line)
            End If

            If Not reader Is Nothing Then
                reader.Close()
                reader.Dispose()

                writer.Close()
                writer.Dispose()
            End If

            Try
                '--- back up old FF prefs (i.e. before modifications)
                System.IO.File.Copy(FF_prefs, FF_prefs & ".bak", True)
            Catch exp As Exception
                modTools.LogIT("FFBrowser.TriggerImportBookmarksHTML - " & exp.ToString(), System.Diagnostics.EventLogEntryType.Warning)
            End Try

            Try
                '--- Firefox will not start with an empty preferences file
                '--- so we copy the '.bms' version back to the original if it exists
                System.IO.File.Copy(FF_prefs_tmp, FF_prefs, True)
            Catch exp As Exception
                modTools.LogIT("FFBrowser.TriggerImportBookmarksHTML - " & exp.ToString(), System.Diagnostics.EventLogEntryType.Warning)
            End Try

            Try
                System.IO.File.Delete(FF_prefs_tmp)

            Catch exp As Exception
                modTools.LogIT("FFBrowser.TriggerImportBookmarksHTML - " & exp.ToString(), System.Diagnostics.EventLogEntryType.Warning)
            End Try

            Return True

        Catch exp As FileLoadException
            Return False
        Catch exp As System.IO.FileNotFoundException
            Return False

        Catch exp As Exception
            modTools.LogIT("Problem reading proxy settings from 'prefs.js'", System.Diagnostics.EventLogEntryType.Warning)
            Return False
        Finally

        End Try

    End Function

    Friend Function ExportBookmarksHTML(Optional ByVal enableExport As Boolean = False) As Boolean
        Dim reader As StreamReader = Nothing
        Dim writer As StreamWriter = Nothing
        Dim buffer As New ArrayList
        Dim line As String = ""
        Dim blnFound As Boolean = False

        Dim firefoxdefdir As String = GetFFFavoritesDir()
        Dim FF_prefs As String
        Dim FF_prefs_tmp As String
        Try
            FF_prefs = modTools.AddTrailing(firefoxdefdir, "\"c) & "prefs.js"
            FF_prefs_tmp = modTools.AddTrailing(firefoxdefdir, "\"c) & "prefs.js.bms"

            reader = System.IO.File.OpenText(FF_prefs)
            If System.IO.File.Exists(FF_prefs_tmp) Then
                Try
                    System.IO.File.Delete(FF_prefs_tmp)
                    writer = System.IO.File.CreateText(FF_prefs_tmp)
                Catch exp As Exception
                    modTools.LogIT("FFBrowser.ExportBookmarksHTML - " & exp.ToString(), System.Diagnostics.EventLogEntryType.Warning)
                End Try
            Else

                Try
                    writer = System.IO.File.CreateText(FF_prefs_tmp)
                Catch exp As Exception
                    modTools.LogIT("FFBrowser.ExportBookmarksHTML - " & exp.ToString(), System.Diagnostics.EventLogEntryType.Warning)
                End Try

            End If


            If reader.BaseStream.Length > 0 Then
                While reader.Peek <> -1
                    line = Trim(reader.ReadLine())
                    If enableExport = True Then
                        If line.Contains("user_pref(""browser.bookmarks.autoExportHTML") Then
                            line = "user_pref(""browser.bookmarks.autoExportHTML"", true);"
                            blnFound = True
                        End If

                    Else

                        If line.Contains("user_pref(""browser.bookmarks.autoExportHTML") Then
                            line = "user_pref(""browser.bookmarks.autoExportHTML"", false);"
                            blnFound = True
                        End If

                    End If

                    writer.WriteLine(line)

                End While
            End If

            If blnFound = False Then
                '---  if the line is not present (due to circumstances?)
                If enableExport = True Then
                    line = "user_pref(""browser.bookmarks.autoExportHTML"", true);"
                Else
                    line = "user_pref(""browser.bookmarks.autoExportHTML"", false);"

                End If

                writer.WriteLine(line)
            End If


            If Not reader Is Nothing Then
                reader.Close()
                reader.Dispose()

                writer.Close()
                reader.Dispose()
            End If
            Try
                '--- back up old FF prefs (i.e. before modifications)
                System.IO.File.Copy(FF_prefs, FF_prefs & ".bak", True)
            Catch exp As Exception
                modTools.LogIT("FFBrowser.TriggerImportBookmarksHTML - " & exp.ToString(), System.Diagnostics.EventLogEntryType.Warning)
            End Try

            Try
                '--- Firefox will not start with an empty preferences file
                '--- so we copy the '.bms' version back to the original if it exists
                System.IO.File.Copy(FF_prefs_tmp, FF_prefs, True)
            Catch exp As ArgumentException
                'do nothing
            Catch exp As Exception
                'do nothing
            End Try

            Try
                System.IO.File.Delete(FF_prefs_tmp)

            Catch exp As Exception
                modTools.LogIT("FFBrowser.TriggerImportBookmarksHTML - " & exp.ToString(), System.Diagnostics.EventLogEntryType.Warning)
            End Try

            Return True

        Catch exp As FileLoadException
            Return False

        Catch exp As System.IO.FileNotFoundException
            Return False

        Catch exp As Exception
            modTools.LogIT("Problem reading proxy settings from 'prefs.js'", System.Diagnostics.EventLogEntryType.Warning)
            Return False

        Finally

        End Try
    End Function

    Private Sub objFFWatcher_FileWatchError(ByVal ErrMsg As String) Handles objFFWatcher.FileWatchError
        modTools.LogIT(ErrMsg.ToString(), System.Diagnostics.EventLogEntryType.Warning)
    End Sub
End Class
