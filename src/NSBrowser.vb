Imports System.IO

Public Class NSBrowser
    Inherits BMSBrowser

    Private strInternalFile As String = GetNSInternalFile()
    Private strBookmarkFile As String = GetNSBookmarksFile()
    Private strAddBankFile As String = GetNSAddBankFile()
    Private strDeleteBankFile As String = GetNSDeleteBankFile()

    Public NSBookmarks As New Hashtable
    Public NSBookmarksTree As New Hashtable
    'The file's own set, before the banks: the banks are the difference from it
    Private NSFileBookmarks As New Hashtable
    Public NSBookmarksTitle As String = ""

    Public WithEvents objNSWatcher As New clsFSW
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

    Private AddStack As Stack = New Stack
    Private DeleteStack As Stack = New Stack
    Private Write As New NSWriteFile

    Property PersonalToolbarComments() As String
        Get
            Return mPersonalToolbarComments
        End Get
        Set(ByVal Value As String)
            mPersonalToolbarComments = Value
        End Set
    End Property

    Property PersonalToolbarName() As String
        Get
            Return mPersonalToolbarName
        End Get
        Set(ByVal Value As String)
            mPersonalToolbarName = Value
        End Set
    End Property

    Property PersonalToolbarModifiedDate() As String
        Get
            Return mPersonalToolbarModifiedDate
        End Get
        Set(ByVal Value As String)
            mPersonalToolbarModifiedDate = Value
        End Set
    End Property

    Property PersonalToolbarAddDate() As String
        Get
            Return mPersonalToolbarAddDate
        End Get
        Set(ByVal Value As String)
            mPersonalToolbarAddDate = Value
        End Set
    End Property

    Property PersonalToolbarID() As String
        Get
            Return mPersonalToolbarID
        End Get
        Set(ByVal Value As String)
            mPersonalToolbarID = Value
        End Set
    End Property

    Property BookmarksCurrentNodeID() As String
        Get
            Return mBookmarksCurrentNodeID
        End Get
        Set(ByVal Value As String)
            mBookmarksCurrentNodeID = Value
        End Set
    End Property

    Property BookmarksLastModified() As String
        Get
            Return mBookmarksLastModified
        End Get
        Set(ByVal Value As String)
            mBookmarksLastModified = Value
        End Set
    End Property

    Property BookmarksMetaTag() As String
        Get
            Return mBookmarksMetaTag
        End Get
        Set(ByVal Value As String)
            mBookmarksMetaTag = Value
        End Set
    End Property

    Property BookmarksComment() As String
        Get
            Return mBookmarksComment
        End Get
        Set(ByVal Value As String)
            mBookmarksComment = Value
        End Set
    End Property

    Property BookmarksDocumentType() As String
        Get
            Return mBookmarksDocType
        End Get
        Set(ByVal Value As String)
            mBookmarksDocType = Value
        End Set
    End Property

    Property BookmarksTitle() As String
        Get
            Return mBookmarksTitle
        End Get
        Set(ByVal Value As String)
            mBookmarksTitle = Value

        End Set
    End Property

    Property BookmarksPageTitle() As String
        Get
            Return mBookmarksPageTitle
        End Get
        Set(ByVal Value As String)
            mBookmarksPageTitle = Value
        End Set
    End Property

    Friend ReadOnly Property Directory() As String
        Get
            Return GetNSFavoritesDir()
        End Get
    End Property

    Friend ReadOnly Property Bookmarks() As Hashtable
        Get
            Return NSBookmarks
        End Get
    End Property

    Friend Function CreateWatch() As Boolean
        Try
            If System.IO.Directory.Exists(GetNSFavoritesDir) Then
                objNSWatcher.FolderToMonitor = GetNSFavoritesDir()
                objNSWatcher.IncludeSubfolders = False
                objNSWatcher.StopWatch()
                Return True
            Else
                Return False
            End If
        Catch excT As Exception
            Throw excT
        End Try
    End Function

    Friend Function DestroyWatch() As Boolean
        Try
            If Not objNSWatcher Is Nothing Then
                objNSWatcher = Nothing
                Return True
            Else
                Return False
            End If
        Catch excT As Exception
            Throw excT
        End Try
    End Function

    Friend Function StartWatch() As Boolean
        Try
            objNSWatcher.StartWatch()
            Return True
        Catch excT As Exception
            Throw excT
        End Try

    End Function

    Friend Function StopWatch() As Boolean
        Try
            objNSWatcher.StopWatch()
            Return True
        Catch excT As Exception
            Throw excT
        End Try
    End Function

    Private Function GetNSBookmarksFile() As String
        Try
            Return AddTrailing(GetNSFavoritesDir(), "\"c) & "bookmarks.html"
        Catch excT As Exception
            Throw excT
        End Try
    End Function

    Private Function GetNSInternalFile() As String
        Try
            Return AddTrailing(GetNSFavoritesDir(), "\"c) & "~bookmarks.bms"
        Catch excT As Exception
            Throw excT
        End Try
    End Function

    Private Function GetNSAddBankFile() As String
        Try
            Return AddTrailing(GetNSFavoritesDir(), "\"c) & GetLastEmail() & ".bmsadd.xml"
        Catch excT As Exception
            Throw excT
        End Try
    End Function

    Private Function GetNSDeleteBankFile() As String
        Try
            Return AddTrailing(GetNSFavoritesDir(), "\"c) & GetLastEmail() & ".bmsdelete.xml"
        Catch excT As Exception
            Throw excT
        End Try
    End Function

    Friend Sub FlushInternalFiles()
        Try
            If File.Exists(strInternalFile) Then
                File.Delete(strInternalFile)
            End If
            If File.Exists(strAddBankFile) Then
                File.Delete(strAddBankFile)
            End If
            If File.Exists(strDeleteBankFile) Then
                File.Delete(strDeleteBankFile)
            End If
        Catch excT As Exception
            Throw excT
        End Try
    End Sub

    Friend Function GetNSFavoritesDir() As String
        Dim arrFileHolder As New ArrayList
        Dim ret As String
        Dim lTemp As Integer
        Dim strTempFile As String

        Try
            If String.Compare(CStr(GetRegistryKey("SyncNetscape")), "True") = 0 Then
                '// First try the old way
                Try
                    If (File.Exists(CStr(GetRegistryKey("NetscapeDir") + "\bookmarks.html"))) And GetRegistryKey("NetscapeDir").ToString.Length > 0 Then
                        ret = GetRegistryKey("NetscapeDir").ToString()
                        Return ret
                    End If
                Catch Exc As Exception
                    ' Intentionally left empty
                End Try

                '// Check for new browser support
                mstrPath = Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) & "\Netscape\NSB\Profiles.ini"
                If File.Exists(mstrPath) Then
                    Dim oProfile As New IniFile(mstrPath)

                    lTemp = 0
                    Do
                        Try
                            strTempFile = oProfile.GetString("Profile" & Trim(Str(lTemp)), "Path", "")
                        Catch Exc As Exception
                            Exit Do
                        End Try

                        If strTempFile = "" Then Exit Do
                        arrFileHolder.Add(strTempFile)
                        lTemp = lTemp + 1
                    Loop

                    If arrFileHolder.Count = 1 Then
                        mstrPath = Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) & "\Netscape\NSB\" & Replace(CStr(arrFileHolder(0)), "/", "\")
                        Return mstrPath

                    ElseIf arrFileHolder.Count > 1 Then
                        '// We have more then one rather then try to guess
                        '// We will take the first one as the default then once we
                        '// Serialize the object and make a copy. We will monitor
                        '// The proper object based on the settings in the UI.
                        mstrPath = Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) & "\Netscape\NSB\" & Replace(CStr(arrFileHolder(0)), "/", "\")
                        Return mstrPath
                    Else
                        Return ""
                    End If
                Else
                    Return ""
                End If
            Else
                Return ""
            End If
        Catch excF As FileNotFoundException
            Return ""
        Catch excT As Exception
            Throw excT
        End Try
    End Function

    Friend Function GetPreferences() As Boolean
        Dim arrFileHolder As New ArrayList
        Dim filInput As StreamReader
        Dim HTTPProxy As String = ""
        Dim HTTPProxyPort As String = ""
        Dim FTPProxy As String = ""
        Dim FTPProxyPort As String = ""
        Dim SSLProxy As String = ""
        Dim SSLProxyPort As String = ""
        Dim SOCKSProxy As String = ""
        Dim SOCKSProxyPort As String = ""
        Dim intHTTPProxy As Integer
        Dim intHTTPProxyPort As Integer
        Dim intFTPProxy As Integer
        Dim intFTPProxyPort As Integer
        Dim intSSLProxy As Integer
        Dim intSSLProxyPort As Integer
        Dim intSOCKSProxy As Integer
        Dim intSOCKSProxyPort As Integer

        Dim strPath As String = GetNSFavoritesDir()
        Dim strKey As String
        Dim strTempFile As String
        Try
            strTempFile = AddTrailing(strPath, "\"c) & "prefs.js"
            filInput = File.OpenText(strTempFile)
            If filInput.BaseStream.Length > 0 Then
                While filInput.Peek <> -1
                    strKey = Trim(filInput.ReadLine())
                    If strKey.IndexOf("network.proxy.ftp_port") > 0 Then
                        intFTPProxyPort = strKey.IndexOf("network.proxy.ftp_port") + 25
                    End If
                    If strKey.IndexOf("network.proxy.ftp") > 0 And strKey.IndexOf("network.proxy.ftp_port") = -1 Then
                        intFTPProxy = strKey.IndexOf("network.proxy.ftp") + 21
                    End If
                    If strKey.IndexOf("network.proxy.http_port") > 0 Then
                        intHTTPProxyPort = strKey.IndexOf("network.proxy.http_port") + 26
                    End If
                    If strKey.IndexOf("network.proxy.http") > 0 And strKey.IndexOf("network.proxy.http_port") = -1 Then
                        intHTTPProxy = strKey.IndexOf("network.proxy.http") + 22
                    End If
                    If strKey.IndexOf("network.proxy.socks_port") > 0 Then
                        intSOCKSProxyPort = strKey.IndexOf("network.proxy.socks_port") + 27
                    End If
                    If strKey.IndexOf("network.proxy.socks""") > 0 And strKey.IndexOf("network.proxy.socks_port") = -1 Then
                        intSOCKSProxy = strKey.IndexOf("network.proxy.socks") + 23
                    End If
                    If strKey.IndexOf("network.proxy.ssl_port") > 0 Then
                        intSSLProxyPort = strKey.IndexOf("network.proxy.ssl_port") + 25
                    End If
                    If strKey.IndexOf("network.proxy.ssl") > 0 And strKey.IndexOf("network.proxy.ssl_port") = -1 Then
                        intSSLProxy = strKey.IndexOf("network.proxy.ssl") + 21
                    End If

                    If intFTPProxy > 0 Then
                        FTPProxy = strKey.Substring(intFTPProxy, strKey.IndexOf("""", intFTPProxy) - intFTPProxy)
                    End If

                    If intFTPProxyPort > 0 Then
                        FTPProxyPort = strKey.Substring(intFTPProxyPort, strKey.IndexOf(")", intFTPProxyPort) - intFTPProxyPort)
                    End If

                    If intHTTPProxy > 0 Then
                        HTTPProxy = strKey.Substring(intHTTPProxy, strKey.IndexOf("""", intHTTPProxy) - intHTTPProxy)
                    End If

                    If intHTTPProxyPort > 0 Then
                        HTTPProxyPort = strKey.Substring(intHTTPProxyPort, strKey.IndexOf(")", intHTTPProxyPort) - intHTTPProxyPort)
                    End If

                    If intSOCKSProxy > 0 Then
                        SOCKSProxy = strKey.Substring(intSOCKSProxy, strKey.IndexOf("""", intSOCKSProxy) - intSOCKSProxy)
                    End If

                    If intSOCKSProxyPort > 0 Then
                        SOCKSProxyPort = strKey.Substring(intSOCKSProxyPort, strKey.IndexOf(")", intSOCKSProxyPort) - intSOCKSProxyPort)
                    End If

                    If intSSLProxy > 0 Then
                        SSLProxy = strKey.Substring(intSSLProxy, strKey.IndexOf("""", intSSLProxy) - intSSLProxy)
                    End If

                    If intSSLProxyPort > 0 Then
                        SSLProxyPort = strKey.Substring(intSSLProxyPort, strKey.IndexOf(")", intSSLProxyPort) - intSSLProxyPort)
                    End If

                    If FTPProxy <> "" Then
                        SetRegistryKey("FTPProxy", FTPProxy)
                        FTPProxy = ""
                        intFTPProxy = 0
                    End If

                    If FTPProxyPort <> "" Then
                        SetRegistryKey("FTPProxyPort", FTPProxyPort)
                        FTPProxyPort = ""
                        intFTPProxyPort = 0
                    End If

                    If HTTPProxy <> "" Then
                        SetRegistryKey("HTTPProxy", HTTPProxy)
                        HTTPProxy = ""
                        intHTTPProxy = 0
                    End If

                    If HTTPProxyPort <> "" Then
                        SetRegistryKey("HTTPProxyPort", HTTPProxyPort)
                        HTTPProxyPort = ""
                        intHTTPProxyPort = 0
                    End If

                    If SOCKSProxy <> "" Then
                        SetRegistryKey("SOCKSProxy", SOCKSProxy)
                        SOCKSProxy = ""
                        intSOCKSProxy = 0
                    End If

                    If SOCKSProxyPort <> "" Then
                        SetRegistryKey("SOCKSProxyPort", SOCKSProxyPort)
                        SOCKSProxyPort = ""
                        intSOCKSProxyPort = 0
                    End If

                    If SSLProxy <> "" Then
                        SetRegistryKey("SSLProxy", SSLProxy)
                        SSLProxy = ""
                        intSSLProxy = 0
                    End If

                    If SSLProxyPort <> "" Then
                        SetRegistryKey("SSLProxyPort", SSLProxyPort)
                        SSLProxyPort = ""
                        intSSLProxyPort = 0
                    End If
                End While
            End If
            If filInput IsNot Nothing Then
                filInput.Close()
            End If
            Return True
        Catch excL As FileLoadException
            Return False
        Catch excF As FileNotFoundException
            Return False
        Catch excT As Exception
            LogIT("Problem reading proxy settings from 'prefs.js'", EventLogEntryType.Warning)
            Return False
        Finally

        End Try
    End Function

    'purpose:  To load in all bookmarks of the Netscape profile (bookmarks.html) into
    '                the RAM based working set, then apply the add/delete banks
    'parameters: none
    'returns:  None
    Public Sub LoadFavorites()
        Dim filInput As StreamReader = Nothing
        Dim objBookmark As NSBookmark
        Dim strKey As String
        Dim strFile As String = GetNSBookmarksFile()

        Try
            If Not File.Exists(strFile) Then
                LogIT(My.Resources.Language.NetscapeBookmarksHTMLFoundMissing & " - " & strFile, EventLogEntryType.Warning)
                Exit Sub
            End If
            filInput = File.OpenText(strFile)
            gstrStatus = My.Resources.Language.LoadingNSFavorites
            'Cleared only once the file is open: a file that cannot be read keeps the previous set
            NSBookmarks.Clear()
            NSBookmarksTree.Clear()

            While filInput.Peek <> -1
                'Parseline keeps the folder stack, fills NSBookmarksTree and the <DD> comments
                objBookmark = Parseline(Trim(filInput.ReadLine()))
                If Not objBookmark Is Nothing AndAlso Not objBookmark.Name Is Nothing AndAlso Not objBookmark.URL Is Nothing Then
                    If objBookmark.Path = "" Then objBookmark.Path = "\"
                    strKey = AddTrailing(objBookmark.Path, "\"c) & objBookmark.Name & objBookmark.URL
                    If Not NSBookmarks.ContainsKey(strKey) Then NSBookmarks.Add(strKey, objBookmark)
                End If
            End While
            filInput.Close()
            NSFileBookmarks = CType(NSBookmarks.Clone(), Hashtable)

            'Changes written while Netscape was running wait in the banks
            If File.Exists(GetNSAddBankFile()) And File.Exists(GetNSDeleteBankFile()) Then
                Dim objPersist As New BMSPersist
                objPersist.DeSerializeAddDelete(GetNSFavoritesDir())
                ApplyBank()
            End If
        Catch excT As Exception
            LogIT("NSBrowser.LoadFavorites - " & excT.ToString(), EventLogEntryType.Warning)
        Finally
            If filInput IsNot Nothing Then filInput.Close()
        End Try
    End Sub

    Friend Function WriteFavorites() As Boolean
        Dim objXMLfile As StreamWriter = Nothing
        Dim strLine As String
        Dim intCount As Integer
        Dim ex As Exception

        Try
            gstrStatus = My.Resources.Language.WritingNetscapeBookmarks
            If IsRunning(BrowserType.Netscape) Then
                'Cannot be executed if browser is currently running
                If gintSyncTriggeredBy <> BrowserType.Netscape Then
                    'a trigger other than running browser detected 
                    Try
                        objXMLfile = File.CreateText(strInternalFile)
                    Catch ex
                        LogIT("NSBrowser.WriteFavorites.CreateInternalFile - " & ex.ToString(), EventLogEntryType.Warning)
                    End Try
                    garrIsBrowserCurrent(BrowserType.Netscape) = False
                Else
                    'trigger is Netscape running
                    If File.Exists(strInternalFile) Then
                        Try
                            File.Delete(strInternalFile)
                            objXMLfile = File.CreateText(strInternalFile)
                            garrIsBrowserCurrent(BrowserType.Netscape) = False
                            Exit Try
                        Catch ex
                            LogIT("NSBrowser.WriteFavorites.ReCreateInternalFile - " & ex.ToString(), EventLogEntryType.Warning)
                            Exit Try
                        End Try
                    Else
                        garrIsBrowserCurrent(BrowserType.Netscape) = True
                        Return True
                    End If
                End If
            Else
                'Not starting from running browser
                If gintSyncTriggeredBy <> BrowserType.Netscape Then
                    'Netscape WriteFavorites request triggered by other than current setting
                    Try
                        If File.Exists(strBookmarkFile) Then
                            File.Copy(strBookmarkFile, strBookmarkFile & ".bms.bak", True)
                            objXMLfile = File.CreateText(strBookmarkFile & ".bms.tmp")
                        End If
                        Exit Try
                    Catch ex
                        LogIT("NSBrowser.WriteFavorites.BackupInternalFile - " & ex.ToString(), EventLogEntryType.Warning)
                        Exit Try
                    End Try
                Else
                    'Netscape is triggering or Netscape just restarted triggering 
                    Try
                        If File.Exists(strInternalFile) Then
                            If File.Exists(strBookmarkFile) Then
                                File.Copy(strBookmarkFile, strBookmarkFile & ".bms.bak", True)
                                File.Copy(strInternalFile, strBookmarkFile, True)
                            Else
                                File.Copy(strInternalFile, strBookmarkFile)
                            End If
                            File.Delete(strInternalFile)

                            Dim objPersist As New BMSPersist
                            objPersist.FlushAddDeleteBanks(mobNSBrowser.GetNSFavoritesDir())

                            garrIsBrowserCurrent(BrowserType.Netscape) = True
                            Return True
                        Else
                            Return True
                        End If
                    Catch ex
                        LogIT("NSBrowser.WriteFavorites.MoveToInternalFile - " & ex.ToString(), EventLogEntryType.Warning)
                    End Try
                End If
            End If
            If objXMLfile Is Nothing Then Return False

            If gblnWriteXBELControlFile = True Then
                ControlFile.Write(NSBookmarks, BrowserType.Netscape)
            End If

            'Begin assemble Bookmark list
            objXMLfile.WriteLine("<!DOCTYPE " & mobNSBrowser.BookmarksDocumentType.ToString() & ">")
            strLine = "<!-- This file was automatically generated by PriveTro." & vbNewLine & _
                      "     It will be read and overwritten." & vbNewLine & _
                      "     DO NOT EDIT! -->"
            objXMLfile.WriteLine(strLine)
            objXMLfile.WriteLine("<META " & mobNSBrowser.BookmarksMetaTag.ToString() & ">")
            objXMLfile.WriteLine("<TITLE>" & mobNSBrowser.BookmarksPageTitle.ToString() & "</TITLE>")
            objXMLfile.WriteLine("<H1 LAST_MODIFIED=" & Chr(34) & mobNSBrowser.BookmarksLastModified.ToString() & Chr(34) & ">" & mobNSBrowser.BookmarksPageTitle.ToString() & "</H1>" & vbNewLine)

            'Pump entire internal bookmark list to Netscape file
            intCount = BookTree.tvPopup.GetNodeCount(False)
            If intCount > 0 Then
                Dim objBookmark As New BMSBookmark
                Dim slPath As New SortedList
                WriteAllMenuNodes(BookTree.tvPopup.Nodes, objXMLfile)
            Else
                LogIT("Internal master Bookmark table is empty, Netscape write failed", EventLogEntryType.Warning)
                Return False
            End If

            'End assemble Bookmark list

            objXMLfile.Close()

            If IsRunning(BrowserType.Netscape) = False Then 'Netscape is not running

                If gintSyncTriggeredBy <> BrowserType.Netscape Then
                    'Netscape WriteFavorites request triggered by other than current setting
                    File.Copy(strBookmarkFile & ".bms.tmp", strBookmarkFile, True)
                    File.Delete(strBookmarkFile & ".bms.tmp")
                    garrIsBrowserCurrent(BrowserType.Netscape) = True
                    'The file holds the whole set now: the banks are spent
                    Dim objBanks As New BMSPersist
                    objBanks.FlushAddDeleteBanks(mobNSBrowser.GetNSFavoritesDir())
                End If
            Else
                'Netscape is running let it consume bms files 
                'Banked: what its file lacks of the set written and what it holds beyond it
                Synchronizer.DiffBookmarkSets(NSFileBookmarks, TokenState.BROWSERSTALE)
                Dim objPersist As New BMSPersist
                objPersist.SerializeAddDelete(mobNSBrowser.GetNSFavoritesDir())
            End If

            If Not objXMLfile Is Nothing Then
                objXMLfile.Close()
                objXMLfile = Nothing
            End If
            Return True
        Catch excW As IOException
            Return False
        Catch excT As Exception
            Throw excT
        Finally
            If objXMLfile IsNot Nothing Then objXMLfile.Close()
        End Try

    End Function

    Friend Sub WriteAllMenuNodes(ByVal Nodes As TreeNodeCollection, ByVal oWrite As StreamWriter)
        Try
            Dim myEnumerator As IEnumerator = Nodes.GetEnumerator()
            While myEnumerator.MoveNext()
                Dim objNode As TreeNode = CType(myEnumerator.Current, TreeNode)

                If objNode.Nodes.Count > 0 Then
                    If String.Compare(objNode.Text, "Favorites") = 0 Then
                        WriteMenuNodes(objNode.Nodes, oWrite)
                    End If
                End If

            End While
        Catch excT As Exception
            Throw excT
        End Try
    End Sub

    Friend Sub WriteMenuNodes(ByVal Nodes As TreeNodeCollection, ByVal owrite As StreamWriter)
        Dim arrFullPath As Array
        Dim strURLPath As String
        Dim ID As String

        Try
            owrite.Write(Write.OpenList())
            Dim myEnumerator As IEnumerator = Nodes.GetEnumerator()
            Dim objNode As TreeNode
            While myEnumerator.MoveNext()
                objNode = CType(myEnumerator.Current, TreeNode)

                Dim linkData As New BMSBookmark
                If Not objNode.Tag Is Nothing Then
                    linkData = CType(objNode.Tag, BMSBookmark)
                    If linkData.URL <> "" Then

                        arrFullPath = Split(objNode.FullPath, "\")
                        strURLPath = DeleteLeading(objNode.FullPath.Remove(0, arrFullPath(0).length), "\"c)
                        If InStr(strURLPath, "\") = 0 Then strURLPath = "\" & strURLPath 'Root bookmarks are keyed "\" & Name & URL

                        If NSBookmarks.ContainsKey(strURLPath & linkData.URL) Then
                            linkData = CType(NSBookmarks.Item(strURLPath & linkData.URL), BMSBookmark)
                        End If

                        owrite.Write(Write.OpenTerm() & "<A HREF=" & Chr(34) & linkData.URL & Chr(34))

                        If linkData.ShortcutURL <> "" Then
                            owrite.Write(" SHORTCUTURL=" & Chr(34) & linkData.ShortcutURL & Chr(34))
                        End If

                        If linkData.Icon <> "" Then
                            owrite.Write(" ICON=" & Chr(34) & linkData.Icon & Chr(34))
                        End If

                        If linkData.LastModified <> "" Then
                            owrite.Write(" LAST_MODIFIED=" & Chr(34) & linkData.LastModified & Chr(34))
                        End If

                        If linkData.LastVisit <> "" Then
                            owrite.Write(" LAST_VISIT=" & Chr(34) & linkData.LastVisit & Chr(34))
                        End If

                        If linkData.CharSet <> "" Then
                            owrite.Write(" LAST_CHARSET=" & Chr(34) & linkData.CharSet & Chr(34))
                        End If

                        If linkData.FeedURL <> "" Then
                            owrite.Write(" FEEDURL=" & Chr(34) & linkData.FeedURL & Chr(34))
                        End If

                        If linkData.ID <> "" Then
                            owrite.Write(" ID=" & Chr(34) & linkData.ID & Chr(34))
                        End If

                        owrite.Write(">" & System.Web.HttpUtility.HtmlEncode(linkData.Name) & "</A>" & vbCrLf)

                        If linkData.Comment <> "" Then
                            owrite.WriteLine("<DD>" & linkData.Comment)
                        End If
                    Else
                        'This Node is Separator
                        owrite.Write(Write.OpenTerm)
                        owrite.Write(objNode.Text)
                    End If
                Else
                    owrite.Write(Write.OpenTerm())
                    'Need to capture Toolbar ID so Personnal Toolbar URLs can be identified

                    If String.Compare(mobNSBrowser.mPersonalToolbarName, objNode.Text) = 0 Then
                        owrite.Write("<H3")
                        If mobNSBrowser.PersonalToolbarAddDate Is "" = False Then
                            owrite.Write(" ADD_DATE=" & Chr(34) & mobNSBrowser.mPersonalToolbarAddDate & Chr(34))
                        End If
                        If mobNSBrowser.PersonalToolbarModifiedDate Is "" = False Then
                            owrite.Write(" LAST_MODIFIED=" & Chr(34) & mobNSBrowser.mPersonalToolbarModifiedDate & Chr(34))
                        End If
                        owrite.Write(" PERSONAL_TOOLBAR_FOLDER=" & Chr(34) & "true" & Chr(34))
                        If mobNSBrowser.PersonalToolbarID Is "" = False Then
                            owrite.Write(" ID=" & Chr(34) & mobNSBrowser.mPersonalToolbarID & Chr(34))
                        End If
                        owrite.Write(">" & System.Web.HttpUtility.HtmlEncode(objNode.Text) & "</H3>" & vbNewLine)
                        If mobNSBrowser.PersonalToolbarComments Is "" = False Then
                            owrite.WriteLine("<DD>" & mobNSBrowser.PersonalToolbarComments.ToString())
                        End If
                    Else
                        ID = "rdf:#$" & BMSEncrypt.GetUniqueID()
                        owrite.Write("<H3 ID=" & Chr(34) & ID & Chr(34) & ">" & System.Web.HttpUtility.HtmlEncode(objNode.Text) & "</H3>" & vbNewLine)
                    End If
                    WriteMenuNodes(objNode.Nodes, owrite)

                End If
            End While
            owrite.Write(Write.CloseList())

        Catch excT As Exception
            Throw excT
        End Try
    End Sub

    Private Function Parseline(ByVal Line As String) As NSBookmark

        Dim buffer As New NSBookmark
        Dim intStart As Integer
        Dim intHRef As Integer
        Dim intEnd As Integer
        Dim intURL As Integer
        Dim intID As Integer
        Dim intIcon As Integer
        Dim intFeedURL As Integer
        Dim intShortcutURL As Integer
        Dim intLastModified As Integer
        Dim intLastVisit As Integer
        Dim intAddDate As Integer
        Dim intlastCharset As Integer
        Dim intH As Integer
        Dim intFolder As Integer
        Dim intName As Integer
        Static NSPath As New Stack
        Static strComment As String
        Static strCurrentNodeID As String
        Dim stackArray As Array
        Dim istrNamePath As String = ""
        Dim istrToken As String
        Dim strHeading As String
        Dim strItem As String
        Dim strName As String
        Dim strID As String

        Try
            Dim tokenFirst4 As String
            If Line.Length > 0 Then
                tokenFirst4 = Line.Substring(0, 4)
            Else
                tokenFirst4 = ""
            End If
            Select Case tokenFirst4
                Case "<DL>"
                    istrToken = "ID="
                    intStart = Line.IndexOf(istrToken)
                    If intStart <> -1 Then
                        strItem = Line.Substring(intStart + istrToken.Length)
                    End If
                Case "<DT>"
                    'Standard bookmark
                    istrToken = "<A HREF="
                    intHRef = Line.IndexOf(istrToken)
                    If intHRef <> -1 Then

                        If Line.IndexOf(" ID=") > 0 Then intID = Line.IndexOf(" ID=") + 5
                        If Line.IndexOf("A HREF=") > 0 Then intURL = Line.IndexOf("A HREF=") + 8
                        If Line.IndexOf("LAST_CHARSET=") > 0 Then intlastCharset = Line.IndexOf("LAST_CHARSET=") + 14
                        If Line.IndexOf("LAST_VISIT=") > 0 Then intLastVisit = Line.IndexOf("LAST_VISIT=") + 12
                        If Line.IndexOf("LAST_MODIFIED=") > 0 Then intLastModified = Line.IndexOf("LAST_MODIFIED=") + 15
                        If Line.IndexOf("ICON=") > 0 Then intIcon = Line.IndexOf("ICON=") + 6
                        If Line.IndexOf("FEEDURL=") > 0 Then intFeedURL = Line.IndexOf("FEEDURL=") + 9
                        If Line.IndexOf("SHORTCUTURL=") > 0 Then intShortcutURL = Line.IndexOf("SHORTCUTURL=") + 13

                        intName = Line.IndexOf(Chr(34) & ">") + 2
                        strName = System.Web.HttpUtility.HtmlDecode(Line.Substring(intName, Line.IndexOf("</A>", intName) - intName))

                        buffer.Name = strName

                        If intID > 0 Then buffer.ID = Line.Substring(intID, Line.IndexOf("""", intID) - intID)
                        buffer.URL = Line.Substring(intURL, Line.IndexOf("""", intURL) - intURL)
                        If intShortcutURL > 0 Then buffer.ShortcutURL = Line.Substring(intShortcutURL, Line.IndexOf("""", intShortcutURL) - intShortcutURL)
                        If intFeedURL > 0 Then buffer.FeedURL = Line.Substring(intFeedURL, Line.IndexOf("""", intFeedURL) - intFeedURL)
                        If intIcon > 0 Then buffer.Icon = Line.Substring(intIcon, Line.IndexOf("""", intIcon) - intIcon)
                        If intlastCharset > 0 Then buffer.CharSet = Line.Substring(intlastCharset, Line.IndexOf("""", intlastCharset) - intlastCharset)
                        If intLastVisit > 0 Then buffer.LastVisit = Line.Substring(intLastVisit, Line.IndexOf("""", intLastVisit) - intLastVisit)
                        If intLastModified > 0 Then buffer.LastModified = Line.Substring(intLastModified, Line.IndexOf("""", intLastModified) - intLastModified)


                        'Extract name path from stack 
                        stackArray = NSPath.ToArray
                        Array.Reverse(stackArray)

                        For Each strItem In stackArray
                            istrNamePath &= strItem & "\"
                        Next

                        'Prepare Stack Folder name for hash key
                        istrNamePath = DeleteTrailing(istrNamePath, "\"c)
                        buffer.Path = System.Web.HttpUtility.HtmlDecode(istrNamePath)
                        If istrNamePath = "" Then istrNamePath = "\"

                        strCurrentNodeID = AddTrailing(istrNamePath, "\"c) & buffer.Name & buffer.URL

                    End If

                    'Nested Folder markers 
                    istrToken = "<H"
                    intStart = Line.IndexOf(istrToken)
                    If intStart <> -1 Then

                        If Line.IndexOf("<H") > 0 Then intH = Line.IndexOf("<H") + 1
                        If Line.IndexOf("</H") > 0 Then intEnd = Line.IndexOf("</H") + 2
                        If Line.IndexOf(" ID=") > 0 Then intID = Line.IndexOf(" ID=") + 5
                        If Line.IndexOf("LAST_MODIFIED=") > 0 Then intLastModified = Line.IndexOf("LAST_MODIFIED=") + 15
                        If Line.IndexOf("ADD_DATE=") > 0 Then intAddDate = Line.IndexOf("ADD_DATE=") + 10
                        If Line.IndexOf("LAST_MODIFIED=") > 0 Then intLastModified = Line.IndexOf("LAST_MODIFIED=") + 15
                        If Line.IndexOf("PERSONAL_TOOLBAR_FOLDER=") > 0 Then intFolder = Line.IndexOf("PERSONAL_TOOLBAR_FOLDER=") + 25
                        If Line.IndexOf(Chr(34) & ">") > 0 Then intName = Line.IndexOf(Chr(34) & ">") + 2

                        If intH > 0 Then strHeading = Line.Substring(intH, Line.IndexOf(" ", intH) - intH)

                        If intFolder > 0 Then buffer.IsPersonalFolder = System.Web.HttpUtility.HtmlDecode(RemoveQuotes(Line.Substring(intFolder, 5)))

                        If String.Compare(buffer.IsPersonalFolder, "true") = 0 Then
                            If intAddDate > 0 Then mobNSBrowser.PersonalToolbarAddDate = System.Web.HttpUtility.HtmlDecode(Line.Substring(intAddDate, 10))
                            If intLastModified > 0 Then mobNSBrowser.PersonalToolbarModifiedDate = System.Web.HttpUtility.HtmlDecode(Line.Substring(intLastModified, 10))
                            If intID > 0 Then mobNSBrowser.PersonalToolbarID = System.Web.HttpUtility.HtmlDecode(Line.Substring(intID, 12)) ' HARDCODE  length of ID
                            If intName > 0 Then mobNSBrowser.PersonalToolbarName = System.Web.HttpUtility.HtmlDecode(Line.Substring(intName, (Line.Length - intName - 5)))
                        End If

                        strID = Line.Substring(intID, Line.IndexOf("""", intID) - intID)
                        istrNamePath = System.Web.HttpUtility.HtmlDecode(Line.Substring(intName, Line.IndexOf("</H", intName) - intName))

                        If Not NSBookmarksTree.ContainsKey(strID) Then
                            NSBookmarksTree.Add(strID, istrNamePath)
                            strCurrentNodeID = strID
                            NSPath.Push(istrNamePath)
                        End If

                    End If

                Case "<!DO"
                    'DocumentType
                    istrToken = "<!DOCTYPE "
                    intStart = Line.IndexOf(istrToken)
                    If intStart <> -1 Then
                        strItem = Line.Substring(intStart + istrToken.Length)
                        strItem = DeleteTrailing(strItem, ">"c)
                        mobNSBrowser.BookmarksDocumentType = strItem
                    End If

                Case "<!--"
                    'Numerous documentation lines

                Case "<MET"
                    'META Information
                    istrToken = "<META "
                    intStart = Line.IndexOf(istrToken)
                    If intStart <> -1 Then
                        strItem = Line.Substring(intStart + istrToken.Length)
                        strItem = (DeleteTrailing(strItem, ">"c))
                        mobNSBrowser.BookmarksMetaTag = strItem
                    End If

                Case "</DL"
                    'DL tag end marker pop path
                    If NSPath.Count > 0 Then
                        NSPath.Pop()
                    End If

                Case "</DT"
                    'DT tag end marker pop path
                    If NSPath.Count > 0 Then
                        NSPath.Pop()
                    End If

                Case "<DD>"
                    'These DDs hold a comment (or Description) regarding a Bookmark
                    strComment = Line.Substring(4, Line.Length - 4)
                    If mobNSBrowser.NSBookmarks.ContainsKey(strCurrentNodeID) Then

                        mobNSBrowser.NSBookmarks(strCurrentNodeID).Comment = strComment
                    Else
                        If String.Compare(mobNSBrowser.PersonalToolbarID, strCurrentNodeID) = 0 Then
                            mobNSBrowser.PersonalToolbarComments = strComment
                        End If
                    End If

                Case "<TIT"
                    istrToken = "<TITLE>"
                    intStart = Line.IndexOf(istrToken)
                    If intStart <> -1 Then
                        strItem = Line.Substring(intStart + istrToken.Length, Line.Length - ((2 * istrToken.Length) + 1))
                        mobNSBrowser.BookmarksPageTitle = strItem
                    End If

                Case "<H1 "
                    'This is the Header line

                Case "<H1>"
                    'If empty....
                    istrToken = "<H1 LAST_MODIFIED="
                    intStart = Line.IndexOf(istrToken)
                    If intStart <> -1 And intStart > 0 Then
                        strItem = Line.Substring(intStart + istrToken.Length + 1, 10)
                        mobNSBrowser.BookmarksLastModified = strItem
                    Else
                        mobNSBrowser.BookmarksLastModified = ""
                    End If

            End Select

        Catch excR As ArgumentOutOfRangeException
            'Intentionally left empty
        Catch excT As Exception
            Throw excT
        End Try
        Return buffer
    End Function

    Private Sub ApplyBank()
        Dim dtItem As DictionaryEntry
        For Each dtItem In mobDeleteBank
            If NSBookmarks.ContainsKey(dtItem.Key) Then
                NSBookmarks.Remove(dtItem.Key)
            End If
        Next
        For Each dtItem In mobAddBank
            If Not NSBookmarks.ContainsKey(dtItem.Key) Then
                NSBookmarks.Add(dtItem.Key, dtItem.Value)
            End If
        Next
    End Sub

    Private Sub objNSWatcher_FileChanged(ByVal FullPath As String) Handles objNSWatcher.FileChanged
        Dim strWItem As String = ""
        Dim intCompare As Integer

        If gblnAutoSyncSelected = True Then

            strWItem = GetNSBookmarksFile()

            intCompare = String.Compare(FullPath, strWItem)

            If intCompare = 0 Then
                Select Case gintState
                    Case State.IDLE
                        mobNSBrowser.StopWatch()
                        gintSyncTriggeredBy = BrowserType.Netscape
                        gintState = State.SYNC
                End Select
                ConfigTimers()
            End If
        Else
            gstrStatus = My.Resources.Language.AutoSyncInManual
            mobNotifyIcon.Icon = GetEmbeddedIcon("PriveTro.SyncStale.ico")
            mobNotifyIcon.Text = My.Resources.Language.SynchronizationNeededDoubleClickToSynchronize
        End If
    End Sub

    Private Sub objNSWatcher_FileWatchError(ByVal ErrMsg As String) Handles objNSWatcher.FileWatchError
        LogIT(ErrMsg.ToString(), EventLogEntryType.Warning)
    End Sub

End Class
