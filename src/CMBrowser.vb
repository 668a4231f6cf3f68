Option Explicit On

Imports System.Diagnostics
Imports System.IO
Imports System.Collections
Imports System.Web
Imports System.Windows.Forms


Public Class CMBrowser
    Inherits BMSBrowser
    Private strInternalFile As String = GetCMInternalFile()
    Private strBookmarkFile As String = GetCMBookmarksFile()
    Private strAddBankFile As String = GetCMAddBankFile()
    Private strDeleteBankFile As String = GetCMDeleteBankFile()
    Public CMBookmarks As New Hashtable
    Public CMBookmarksTree As New Hashtable
    Public CMBookmarksTitle As String = ""
    Public WithEvents objCMWatcher As clsFSW = New clsFSW()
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
    Private AddStack As Stack = New Stack()
    Private DeleteStack As Stack = New Stack()
    Private Write As CMWriteFile = New CMWriteFile

    Public Property PersonalToolbarComments() As String
        Get
            Return mPersonalToolbarComments
        End Get
        Set(ByVal Com As String)
            mPersonalToolbarComments = Com
        End Set
    End Property
    Public Property PersonalToolbarName() As String
        Get
            Return mPersonalToolbarName
        End Get
        Set(ByVal Name As String)
            mPersonalToolbarName = Name
        End Set
    End Property
    Public Property PersonalToolbarModifiedDate() As String
        Get
            Return mPersonalToolbarModifiedDate
        End Get
        Set(ByVal Mod_Date As String)
            mPersonalToolbarModifiedDate = Mod_Date
        End Set
    End Property
    Public Property PersonalToolbarAddDate() As String
        Get
            Return mPersonalToolbarAddDate
        End Get
        Set(ByVal Add_Date As String)
            mPersonalToolbarAddDate = Add_Date
        End Set
    End Property
    Public Property PersonalToolbarID() As String
        Get
            Return mPersonalToolbarID
        End Get
        Set(ByVal Id As String)
            mPersonalToolbarID = Id
        End Set
    End Property
    Public Property BookmarksCurrentNodeID() As String
        Get
            Return mBookmarksCurrentNodeID
        End Get
        Set(ByVal sGuid As String)
            mBookmarksCurrentNodeID = sGuid
        End Set
    End Property
    Public Property BookmarksLastModified() As String
        Get
            Return mBookmarksLastModified
        End Get
        Set(ByVal sLastModified As String)
            mBookmarksLastModified = sLastModified
        End Set
    End Property
    Public Property BookmarksMetaTag() As String
        Get
            Return mBookmarksMetaTag
        End Get
        Set(ByVal sMetaTag As String)
            mBookmarksMetaTag = sMetaTag
        End Set
    End Property
    Public Property BookmarksComment() As String
        Get
            Return mBookmarksComment
        End Get
        Set(ByVal sBookmarksComment As String)
            mBookmarksComment = sBookmarksComment
        End Set
    End Property
    Public Property BookmarksDocumentType() As String
        Get
            Return mBookmarksDocType
        End Get
        Set(ByVal sDocumentType As String)
            mBookmarksDocType = sDocumentType
        End Set
    End Property
    Public Property BookmarksTitle() As String
        Get
            Return mBookmarksTitle
        End Get
        Set(ByVal sBookmarksTitle As String)
            mBookmarksTitle = sBookmarksTitle
        End Set
    End Property
    Public Property BookmarksPageTitle() As String
        Get
            Return mBookmarksPageTitle
        End Get
        Set(ByVal sBookmarksPageTitle As String)
            mBookmarksPageTitle = sBookmarksPageTitle
        End Set
    End Property
    Friend ReadOnly Property Directory() As String
        Get
            Return GetCMFavoritesDir()
        End Get
    End Property
    Friend ReadOnly Property Bookmarks() As Hashtable
        Get
            Return CMBookmarks
        End Get
    End Property
    Friend Function CreateWatch() As Boolean
        Try
            If System.IO.Directory.Exists(GetCMFavoritesDir()) Then
                ' Set properties.
                Me.objCMWatcher.FolderToMonitor = GetCMFavoritesDir()
                Me.objCMWatcher.IncludeSubfolders = False
                Me.objCMWatcher.StopWatch()
                Return True
            Else
                Return False
            End If
        Catch OsEx As Exception
            Throw OsEx
        End Try
    End Function
    Friend Function DestroyWatch() As Boolean
        Try
            If Not objCMWatcher Is Nothing Then
                objCMWatcher = Nothing
                Return True
            Else
                Return False
            End If
        Catch OsEx As Exception
            Throw OsEx
        End Try
    End Function
    Friend Function StartWatch() As Boolean
        Try
            objCMWatcher.StartWatch()
            Return True
        Catch OsEx As Exception
            Throw OsEx
        End Try
    End Function
    Friend Function StopWatch() As Boolean
        Try
            objCMWatcher.StopWatch()
            Return True
        Catch OsEx As Exception
            Throw OsEx
        End Try
    End Function
    Private Function GetCMBookmarksFile() As String
        Try
            Return AddTrailing(GetCMFavoritesDir(), "\"c) & "bookmarks.html"
        Catch Ex As Exception
            Throw Ex
        End Try
    End Function

    Private Function GetCMInternalFile() As String
        Try
            Return AddTrailing(GetCMFavoritesDir(), "\"c) & "~bookmarks.bms"
        Catch Ex As Exception
            Throw Ex
        End Try
    End Function
    Private Function GetCMAddBankFile() As String
        Try
            Return AddTrailing(GetCMFavoritesDir(), "\"c) & GetLastEmail() & ".bmsadd.xml"
        Catch Ex As Exception
            Throw Ex
        End Try
    End Function
    Private Function GetCMDeleteBankFile() As String
        Try
            Return AddTrailing(GetCMFavoritesDir(), "\"c) & GetLastEmail() & ".bmsdelete.xml"
        Catch Ex As Exception
            Throw Ex
        End Try
    End Function
    Friend Sub FlushInternalFiles()
        Try
            'Purge all temp files used by the program
            If File.Exists(strInternalFile) Then
                File.Delete(strInternalFile)
            End If
            If File.Exists(strAddBankFile) Then
                File.Delete(strAddBankFile)
            End If
            If File.Exists(strDeleteBankFile) Then
                File.Delete(strDeleteBankFile)
            End If
            If IsRunning(BrowserType.Firefox) = True Then
                TriggerImportBookmarksHTML(False)
                ExportBookmarksHTML(False)
            Else
                If GetDefaultBrowserType() <> BrowserType.Firefox Then
                    TriggerImportBookmarksHTML(True)
                End If
                ExportBookmarksHTML(True)
            End If
        Catch FlushEx As Exception
            Throw FlushEx
        End Try
    End Sub
    Friend Function GetCMFavoritesDir() As String
        Dim arrList As New ArrayList
        Dim strPath As String = ""
        Dim strProfile As String = ""
        Dim intCount As Integer
        Try
            'grab the users favorites directory from the registry
            If String.Compare(CStr(GetRegistryKey("SyncFirefox")), "True") = 0 Then
                Try
                    If File.Exists(CStr(GetRegistryKey("FirefoxDir") + "\bookmarks.html")) And GetRegistryKey("FirefoxDir").ToString.Length > 0 Then
                        strPath = GetRegistryKey("FirefoxDir").ToString
                        Return strPath
                    End If
                Catch ex As Exception
                End Try
                mstrPath = Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) + "\Mozilla\Firefox\Profiles.ini"
                If File.Exists(mstrPath) Then
                    'read the profile.ini file
                    Dim oProfile As New IniFile(mstrPath)
                    intCount = 0
                    Do While True
                        'loop through each profile name and length
                        Try
                            strProfile = oProfile.GetString("Profile" & Trim(Str(intCount)), "Path", "")
                        Catch Ex As Exception
                            Exit Do
                        End Try
                        If strProfile = "" Then
                            Exit Do
                        Else
                            'add them to an arraylist
                            arrList.Add(strProfile)
                        End If
                        intCount += 1
                    Loop
                    If arrList.Count = 1 Then 'only one user profile
                        mstrPath = Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) + "\Mozilla\Firefox\" + Replace(CStr(arrList.Item(0)), "/", "\")
                        Return mstrPath
                    ElseIf arrList.Count > 1 Then
                        Dim strPathSegment As String = ""
                        Dim strSelectedProfile As String = ""
                        Dim arrProList As New ArrayList
                        Dim strProfProfileToUse As String = ""
                        strSelectedProfile = CStr(GetRegistryKey("FirefoxProfile"))
                        If strSelectedProfile = "" Then
                            For Each strProfile In arrList
                                frmProfiles.lvProfiles.Items.Add(strProfile)
                            Next
                            strProfProfileToUse = frmProfiles.GetSelection
                            frmProfiles.Close()
                            For Each strProfile In arrList
                                If String.Compare(strProfile, strProfProfileToUse) = 0 Then
                                    SetRegistryKey("FirefoxProfile", strProfile)
                                    strPathSegment = strProfile
                                End If
                            Next
                            If strPathSegment = "" Then strPathSegment = strProfile
                        Else
                            'use what is stored in the registry
                            strPathSegment = strSelectedProfile
                        End If
                        mstrPath = Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) + "\Mozilla\Firefox\" + Replace(strPathSegment, "/", "\")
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
        Catch FNFEx As FileNotFoundException
            'The user doesn't have Firefox
            Return ""
        Catch Ex As Exception
            'The user doesn't have Firefox
            Return ""
        End Try
    End Function
    Friend Function GetPreferences() As Boolean
        Dim arrList As New ArrayList
        Dim strLine As String
        Dim File As StreamReader
        Dim strFTPProxy As String = ""
        Dim strFTPProxyPort As String = ""
        Dim strHTTPProxy As String = ""
        Dim strHTTPProxyPort As String = ""
        Dim strSOCKSProxy As String = ""
        Dim strSOCKSProxyPort As String = ""
        Dim strSSLProxy As String = ""
        Dim strSSLProxyPort As String = ""
        Dim intFTPProxy As Integer
        Dim intFTPProxyPort As Integer
        Dim intHTTPProxy As Integer
        Dim intHTTPProxyPort As Integer
        Dim intSOCKSProxy As Integer
        Dim intSOCKSProxyPort As Integer
        Dim intSSLProxy As Integer
        Dim intSSLProxyPort As Integer
        Dim strPrefFile As String = ""
        Dim Dir As String = GetCMFavoritesDir()
        Try
            'grab proxy settings from 'prefs.js'
            strPrefFile = AddTrailing(Dir, "\"c) + "prefs.js"
            File = System.IO.File.OpenText(strPrefFile)
            If File.BaseStream.Length > 0 Then
                Do While File.Peek() <> -1
                    strLine = Trim(File.ReadLine)
                    'find offset for FTPProxy 
                    If strLine.IndexOf("network.proxy.ftp_port") > 0 Then
                        intFTPProxyPort = strLine.IndexOf("network.proxy.ftp_port") + 25
                    End If
                    If strLine.IndexOf("network.proxy.ftp") > 0 And strLine.IndexOf("network.proxy.ftp_port") = -1 Then
                        intFTPProxy = strLine.IndexOf("network.proxy.ftp") + 21
                    End If
                    'find offset for HTTPProxy
                    If strLine.IndexOf("network.proxy.http_port") > 0 Then
                        intHTTPProxyPort = strLine.IndexOf("network.proxy.http_port") + 26
                    End If
                    If strLine.IndexOf("network.proxy.http") > 0 And strLine.IndexOf("network.proxy.http_port") = -1 Then
                        intHTTPProxy = strLine.IndexOf("network.proxy.http") + 22
                    End If
                    'find offset for SOCKSProxy
                    If strLine.IndexOf("network.proxy.socks_port") > 0 Then
                        intSOCKSProxyPort = strLine.IndexOf("network.proxy.socks_port") + 27
                    End If
                    If strLine.IndexOf("network.proxy.socks""") > 0 And strLine.IndexOf("network.proxy.socks_port") = -1 Then
                        intSOCKSProxy = strLine.IndexOf("network.proxy.socks") + 23
                    End If
                    'find offset for SSLProxy
                    If strLine.IndexOf("network.proxy.ssl_port") > 0 Then
                        intSSLProxyPort = strLine.IndexOf("network.proxy.ssl_port") + 25
                    End If
                    If strLine.IndexOf("network.proxy.ssl") > 0 And strLine.IndexOf("network.proxy.ssl_port") = -1 Then
                        intSSLProxy = strLine.IndexOf("network.proxy.ssl") + 21
                    End If
                    If intFTPProxy > 0 Then
                        strFTPProxy = strLine.Substring(intFTPProxy, strLine.IndexOf("""", intFTPProxy) - intFTPProxy)
                    End If
                    If intFTPProxyPort > 0 Then
                        strFTPProxyPort = strLine.Substring(intFTPProxyPort, strLine.IndexOf(")", intFTPProxyPort) - intFTPProxyPort)
                    End If
                    If intHTTPProxy > 0 Then
                        strHTTPProxy = strLine.Substring(intHTTPProxy, strLine.IndexOf("""", intHTTPProxy) - intHTTPProxy)
                    End If
                    If intHTTPProxyPort > 0 Then
                        strHTTPProxyPort = strLine.Substring(intHTTPProxyPort, strLine.IndexOf(")", intHTTPProxyPort) - intHTTPProxyPort)
                    End If
                    If intSOCKSProxy > 0 Then
                        strSOCKSProxy = strLine.Substring(intSOCKSProxy, strLine.IndexOf("""", intSOCKSProxy) - intSOCKSProxy)
                    End If
                    If intSOCKSProxyPort > 0 Then
                        strSOCKSProxyPort = strLine.Substring(intSOCKSProxyPort, strLine.IndexOf(")", intSOCKSProxyPort) - intSOCKSProxyPort)
                    End If
                    If intSSLProxy > 0 Then
                        strSSLProxy = strLine.Substring(intSSLProxy, strLine.IndexOf("""", intSSLProxy) - intSSLProxy)
                    End If
                    If intSSLProxyPort > 0 Then
                        strSSLProxyPort = strLine.Substring(intSSLProxyPort, strLine.IndexOf(")", intSSLProxyPort) - intSSLProxyPort)
                    End If
                    'store the value and reset the offset
                    If strFTPProxy <> "" Then
                        SetRegistryKey("FTPProxy", strFTPProxy)
                        strFTPProxy = ""
                        intFTPProxy = 0
                    End If
                    If strFTPProxyPort <> "" Then
                        SetRegistryKey("FTPProxyPort", strFTPProxyPort)
                        strFTPProxyPort = ""
                        intFTPProxyPort = 0
                    End If
                    If strHTTPProxy <> "" Then
                        SetRegistryKey("HTTPProxy", strHTTPProxy)
                        strHTTPProxy = ""
                        intHTTPProxy = 0
                    End If
                    If strHTTPProxyPort <> "" Then
                        SetRegistryKey("HTTPProxyPort", strHTTPProxyPort)
                        strHTTPProxyPort = ""
                        intHTTPProxyPort = 0
                    End If
                    If strSOCKSProxy <> "" Then
                        SetRegistryKey("SOCKSProxy", strSOCKSProxy)
                        strSOCKSProxy = ""
                        intSOCKSProxy = 0
                    End If
                    If strSOCKSProxyPort <> "" Then
                        SetRegistryKey("SOCKSProxyPort", strSOCKSProxyPort)
                        strSOCKSProxyPort = ""
                        intSOCKSProxyPort = 0
                    End If
                    If strSSLProxy <> "" Then
                        SetRegistryKey("SSLProxy", strSSLProxy)
                        strSSLProxy = ""
                        intSSLProxy = 0
                    End If
                    If strSSLProxyPort <> "" Then
                        SetRegistryKey("SSLProxyPort", strSSLProxyPort)
                        strSSLProxyPort = ""
                        intSSLProxyPort = 0
                    End If
                Loop
            End If
            If File IsNot Nothing Then
                File.Close()
            End If
            Return True
        Catch FLEx As FileLoadException
            Return False
        Catch FNFEx As FileNotFoundException
            Return False
        Catch Ex As Exception
            LogIT("Problem reading proxy settings from 'prefs.js'", EventLogEntryType.Warning)
            Return False
        Finally
        End Try
    End Function
    Friend Function WriteFavorites() As Boolean
        Dim intCount As Integer
        Dim strLine As String
        Dim oFile As StreamWriter = Nothing
        Try
            gstrStatus = My.Resources.Language.WritingFirefoxBookmarks
            If IsRunning(BrowserType.Firefox) Then 'write to the internal file
                If gintSyncTriggeredBy <> BrowserType.Firefox Then
                    Try
                        oFile = File.CreateText(strInternalFile)
                    Catch CFEx As Exception
                        LogIT("CMBrowser.WriteFavorites.CreateInternalFile - " + CFEx.ToString, EventLogEntryType.Warning)
                    End Try
                    garrIsBrowserCurrent(BrowserType.Firefox) = False
                    If GetDefaultBrowserType() <> BrowserType.Firefox Then TriggerImportBookmarksHTML(True)
                    ExportBookmarksHTML(False)
                Else
                    If File.Exists(strInternalFile) Then
                        Try
                            File.Delete(strInternalFile)
                            oFile = File.CreateText(strInternalFile)
                            garrIsBrowserCurrent(BrowserType.Firefox) = False
                        Catch WEx As Exception
                            LogIT("CMBrowser.WriteFavorites.ReCreateInternalFile - " + WEx.ToString, EventLogEntryType.Warning)
                        End Try
                        ExportBookmarksHTML(True)
                    Else
                        garrIsBrowserCurrent(BrowserType.Firefox) = True
                        Return True
                    End If
                End If
            Else 'write to the bookmark file
                If gintSyncTriggeredBy <> BrowserType.Firefox Then
                    Try
                        If File.Exists(strBookmarkFile) Then
                            'make a .bms.bak backup
                            System.IO.File.Copy(strBookmarkFile, strBookmarkFile & ".bms.bak", True)
                            oFile = File.CreateText(strBookmarkFile & ".bms.tmp")
                        Else
                            Return False
                        End If
                    Catch BFEx As Exception
                        LogIT("CMBrowser.WriteFavorites.BackupInternalFile - " + BFEx.ToString, EventLogEntryType.Warning)
                    End Try
                    If GetDefaultBrowserType() <> BrowserType.Firefox Then TriggerImportBookmarksHTML(True)
                Else
                    Try
                        If File.Exists(strInternalFile) Then
                            If File.Exists(strBookmarkFile) Then
                                ' Backup the real file
                                System.IO.File.Copy(strBookmarkFile, strBookmarkFile & ".bms.bak", True)
                                'copy the internal file
                                System.IO.File.Copy(strInternalFile, strBookmarkFile, True)
                            Else
                                'the real file is missing
                                System.IO.File.Copy(strInternalFile, strBookmarkFile)
                            End If
                            File.Delete(strInternalFile)
                            Dim oPersist As New BMSPersist()
                            oPersist.FlushAddDeleteBanks(mobCMBrowser.GetCMFavoritesDir())
                            garrIsBrowserCurrent(BrowserType.Firefox) = True
                            Return True 'break out since we dont need to continue with writing bookmarks
                        Else
                            Return True 'break out and do nothing since we dont want to continue
                        End If
                    Catch IFEx As Exception
                        LogIT("CMBrowser.WriteFavorites.MoveToInternalFile - " + IFEx.ToString, EventLogEntryType.Warning)
                    End Try
                End If
            End If
            If oFile Is Nothing Then Return False
            If gblnWriteXBELControlFile Then ControlFile.Write(CMBookmarks, BrowserType.Firefox)
            oFile.WriteLine("<!DOCTYPE " + mobCMBrowser.BookmarksDocumentType.ToString + ">")
            strLine = "<!-- This file was automatically generated by PriveTro." + vbCrLf
            strLine = strLine + "     It will be read and overwritten." + vbCrLf
            strLine = strLine + "     DO NOT EDIT! -->"
            oFile.WriteLine(strLine)
            oFile.WriteLine("<META " + mobCMBrowser.BookmarksMetaTag.ToString + ">")
            oFile.WriteLine("<TITLE>" + mobCMBrowser.BookmarksPageTitle.ToString + "</TITLE>")
            oFile.WriteLine("<H1 LAST_MODIFIED=""" + mobCMBrowser.BookmarksLastModified.ToString + """>" + mobCMBrowser.BookmarksPageTitle.ToString + "</H1>" + vbCrLf)
            'check if we have anything on the tree
            intCount = BookTree.tvPopup.GetNodeCount(False)
            If intCount > 0 Then
                Dim oMarker As New BMSBookmark
                Dim sl As New SortedList
                'write indented top level node
                WriteAllMenuNodes(BookTree.tvPopup.Nodes, oFile)
            Else
                LogIT("Internal master Bookmark table is empty, Firefox write failed", EventLogEntryType.Warning)
                Return False
            End If
            oFile.Close()
            If Not IsRunning(BrowserType.Firefox) Then
                If gintSyncTriggeredBy <> BrowserType.Firefox Then
                    System.IO.File.Copy(strBookmarkFile & ".bms.tmp", strBookmarkFile, True)
                    System.IO.File.Delete(strBookmarkFile & ".bms.tmp")
                    garrIsBrowserCurrent(BrowserType.Firefox) = True
                End If
            Else
                'we must be running serialized versions to reflect whats changed
                Dim oPersist As New BMSPersist()
                oPersist.SerializeAddDelete(mobCMBrowser.GetCMFavoritesDir())
            End If
            If Not oFile Is Nothing Then
                oFile.Close()
                oFile = Nothing
            End If
            Return True
        Catch ioex As IO.IOException
            Return False
        Catch ex As Exception
            Return False
        Finally
            If oFile IsNot Nothing Then oFile.Close()
        End Try
    End Function
    Friend Sub WriteAllMenuNodes(ByVal Nodes As TreeNodeCollection, ByVal oWrite As System.IO.StreamWriter)
        Try
            For Each tn As TreeNode In Nodes
                If tn.Nodes.Count > 0 Then
                    If String.Compare(tn.Text, "Favorites") = 0 Then
                        WriteMenuNodes(tn.Nodes, oWrite)
                    End If
                End If
            Next
        Catch WmnEx As Exception
            Throw
        End Try
    End Sub
    Friend Sub WriteMenuNodes(ByVal Nodes As TreeNodeCollection, ByVal owrite As System.IO.StreamWriter)
        Dim arrPath As Array
        Dim strPath As String = ""
        Try
            owrite.Write(Me.Write.OpenList)
            For Each tn As TreeNode In Nodes
                Dim oBookmark As New BMSBookmark
                If Not (tn.Tag Is Nothing) Then
                    'this is a first level child node
                    oBookmark = DirectCast(tn.Tag, BMSBookmark)
                    If oBookmark.URL <> "" Then
                        arrPath = Split(tn.FullPath, "\")
                        strPath = DeleteLeading(tn.FullPath().Remove(0, arrPath(0).length), "\"c)
                        'is this bookmark marked for deletion?
                        If CMBookmarks.ContainsKey(strPath + oBookmark.URL) Then
                            oBookmark = DirectCast(CMBookmarks.Item(strPath + oBookmark.URL), BMSBookmark)
                        End If
                        owrite.Write(Me.Write.OpenTerm() + "<A HREF=" + _
                                           """" + oBookmark.URL() + """")
                        If oBookmark.ShortcutURL <> "" Then
                            owrite.Write(" SHORTCUTURL=" + """" + _
                                               oBookmark.ShortcutURL + """")
                        End If
                        If oBookmark.Icon <> "" Then
                            owrite.Write(" ICON=" + """" + oBookmark.Icon + """")
                        End If
                        If oBookmark.LastModified <> "" Then
                            owrite.Write(" LAST_MODIFIED=" + """" + _
                                                oBookmark.LastModified + """")
                        End If
                        If oBookmark.LastVisit <> "" Then
                            owrite.Write(" LAST_VISIT=" + """" + oBookmark.LastVisit + """")
                        End If
                        If oBookmark.CharSet <> "" Then
                            owrite.Write(" LAST_CHARSET=" + """" + oBookmark.CharSet + """")
                        End If
                        If oBookmark.FeedURL <> "" Then
                            owrite.Write(" FEEDURL=" + """" + oBookmark.FeedURL + """")
                        End If
                        If oBookmark.ID <> "" Then
                            owrite.Write(" ID=" + """" + oBookmark.ID + """")
                        End If
                        owrite.Write(">" + HttpUtility.HtmlEncode(oBookmark.Name) + "</A>" + vbCrLf)
                        'write the comment if it exists
                        If oBookmark.Comment <> "" Then
                            owrite.WriteLine("<DD>" + oBookmark.Comment)
                        End If
                    Else 'this is a hierarchy node 
                        owrite.Write(Me.Write.OpenTerm())
                        owrite.Write(tn.Text)
                    End If
                Else 'this is a sub level folder
                    owrite.Write(Me.Write.OpenTerm())
                    If String.Compare(mobCMBrowser.mPersonalToolbarName, tn.Text) = 0 Then
                        owrite.Write("<H3")
                        If Not mobCMBrowser.PersonalToolbarAddDate Is "" Then
                            owrite.Write(" ADD_DATE=""" + mobCMBrowser.mPersonalToolbarAddDate + """")
                        End If
                        If Not mobCMBrowser.PersonalToolbarModifiedDate Is "" Then
                            owrite.Write(" LAST_MODIFIED=""" + mobCMBrowser.mPersonalToolbarModifiedDate + """")
                        End If
                        owrite.Write(" PERSONAL_TOOLBAR_FOLDER=""true""")
                        If Not mobCMBrowser.PersonalToolbarID Is "" Then
                            owrite.Write(" ID=""" + mobCMBrowser.mPersonalToolbarID + """")
                        End If
                        owrite.Write(">" + HttpUtility.HtmlEncode(tn.Text) + "</H3>" + vbCrLf)
                        If Not mobCMBrowser.PersonalToolbarComments Is "" Then
                            owrite.WriteLine("<DD>" + mobCMBrowser.PersonalToolbarComments.ToString)
                        End If
                    Else
                        Dim strTempID As String
                        strTempID = ("rdf:#$" + BMSEncrypt.GetUniqueID)
                        owrite.Write("<H3 ID=""" + strTempID + """>" + HttpUtility.HtmlEncode(tn.Text) + "</H3>" + vbCrLf)
                    End If
                    WriteMenuNodes(tn.Nodes, owrite)
                End If
            Next
            owrite.Write(Me.Write.CloseList)
        Catch
            Throw
        End Try
    End Sub
    Private Function Parseline(ByVal Line As String) As CMBookmark
        Dim intHREF As Integer
        Dim intTag As Integer
        Dim intDL As Integer
        Dim intName As Integer = 0
        Dim intID As Integer
        Dim intLastCharSet As Integer
        Dim intLastVisit As Integer
        Dim intLastModified As Integer
        Dim intIcon As Integer
        Dim intFeedURL As Integer
        Dim intShortcutURL As Integer
        Dim intH_Begin As Integer
        Dim intH_End As Integer
        Dim intAddDate As Integer
        Dim intPTF As Integer
        Dim intH_NameBegin As Integer
        Dim strTag As String
        Dim strPath As String = ""
        Dim strLine As String
        Dim strRetVal As String
        Dim strTag2 As String
        Dim strHeading As String
        Dim strPathSegment As String
        Dim Bookmark As New CMBookmark
        Static Paths As New Stack()
        Static strComment2Add As String
        Static Line2AddComment As String
        Dim strName As String
        Try
            If Line.Length > 0 Then
                strTag = Line.Substring(0, 4)
            Else
                strTag = ""
            End If
            Select Case strTag
                Case "<DL>"
                    strTag2 = "ID="
                    intDL = Line.IndexOf(strTag2)
                    If intDL <> -1 Then
                        strRetVal = Line.Substring(intDL + strTag2.Length)
                    End If
                Case "<DT>"
                    'parse for "<A" 
                    strTag2 = "<A HREF="
                    intHREF = Line.IndexOf(strTag2)
                    If intHREF <> -1 Then
                        If Line.Contains("place:sort") Or Line.Contains("place:folder") Then
                            Exit Select
                        Else
                            If Line.IndexOf(" ID=") > 0 Then intID = Line.IndexOf(" ID=") + 5
                            If Line.IndexOf("A HREF=") > 0 Then intHREF = Line.IndexOf("A HREF=") + 8
                            If Line.IndexOf("LAST_CHARSET=") > 0 Then intLastCharSet = Line.IndexOf("LAST_CHARSET=") + 14
                            If Line.IndexOf("LAST_VISIT=") > 0 Then intLastVisit = Line.IndexOf("LAST_VISIT=") + 12
                            If Line.IndexOf("LAST_MODIFIED=") > 0 Then intLastModified = Line.IndexOf("LAST_MODIFIED=") + 15
                            If Line.IndexOf("ICON=") > 0 Then intIcon = Line.IndexOf("ICON=") + 6
                            If Line.IndexOf("FEEDURL=") > 0 Then intFeedURL = Line.IndexOf("FEEDURL=") + 9
                            If Line.IndexOf("SHORTCUTURL=") > 0 Then intShortcutURL = Line.IndexOf("SHORTCUTURL=") + 13
                            'The Name is after the HREF
                        End If
                        intName = Line.IndexOf("""" + ">") + 2
                        strName = HttpUtility.HtmlDecode(Line.Substring(intName, Line.IndexOf("</A>", intName) - intName))
                        Bookmark.Name = strName
                        If intID > 0 Then Bookmark.ID = Line.Substring(intID, Line.IndexOf("""", intID) - intID)
                        Bookmark.URL = Line.Substring(intHREF, Line.IndexOf("""", intHREF) - intHREF)
                        If intShortcutURL > 0 Then Bookmark.ShortcutURL = Line.Substring(intShortcutURL, Line.IndexOf("""", intShortcutURL) - intShortcutURL)
                        If intFeedURL > 0 Then Bookmark.FeedURL = Line.Substring(intFeedURL, Line.IndexOf("""", intFeedURL) - intFeedURL)
                        If intIcon > 0 Then Bookmark.Icon = Line.Substring(intIcon, Line.IndexOf("""", intIcon) - intIcon)
                        If intLastCharSet > 0 Then Bookmark.CharSet = Line.Substring(intLastCharSet, Line.IndexOf("""", intLastCharSet) - intLastCharSet)
                        If intLastVisit > 0 Then Bookmark.LastVisit = Line.Substring(intLastVisit, Line.IndexOf("""", intLastVisit) - intLastVisit)
                        If intLastModified > 0 Then Bookmark.LastModified = Line.Substring(intLastModified, Line.IndexOf("""", intLastModified) - intLastModified)
                        Dim stackarray As Array
                        stackarray = Paths.ToArray
                        Array.Reverse(stackarray)
                        For Each element As String In stackarray
                            strPath = strPath + element + "\"
                        Next
                        strPath = DeleteTrailing(strPath, "\"c)
                        Bookmark.Path = HttpUtility.HtmlDecode(strPath)
                        If strPath = "" Then strPath = "\"
                        Line2AddComment = AddTrailing(strPath, "\"c) + Bookmark.Name + Bookmark.URL
                    End If
                    'IS THIS A FOLDER TAG?
                    strTag2 = "<H"
                    intHREF = Line.IndexOf(strTag2)
                    If intHREF <> -1 Then
                        If Line.IndexOf("<H") > 0 Then intH_Begin = Line.IndexOf("<H") + 1
                        If Line.IndexOf("</H") > 0 Then intH_End = Line.IndexOf("</H") + 2
                        If Line.IndexOf(" ID=") > 0 Then intID = Line.IndexOf(" ID=") + 5
                        If Line.IndexOf("LAST_MODIFIED=") > 0 Then intLastModified = Line.IndexOf("LAST_MODIFIED=") + 15
                        If Line.IndexOf("ADD_DATE=") > 0 Then intAddDate = Line.IndexOf("ADD_DATE=") + 10
                        If Line.IndexOf("LAST_MODIFIED=") > 0 Then intLastModified = Line.IndexOf("LAST_MODIFIED=") + 15
                        If Line.IndexOf("PERSONAL_TOOLBAR_FOLDER=") > 0 Then intPTF = Line.IndexOf("PERSONAL_TOOLBAR_FOLDER=") + 25
                        If Line.IndexOf("""" + ">") > 0 Then intH_NameBegin = Line.IndexOf("""" + ">") + 2
                        If intH_Begin > 0 Then strHeading = Line.Substring(intH_Begin, Line.IndexOf(" ", intH_Begin) - intH_Begin)
                        If intPTF > 0 Then
                            Bookmark.IsPersonalFolder = HttpUtility.HtmlDecode(RemoveQuotes(Line.Substring(intPTF, 5)))
                        End If
                        If String.Compare(Bookmark.IsPersonalFolder, "true") = 0 Then
                            If intAddDate > 0 Then mobCMBrowser.PersonalToolbarAddDate = HttpUtility.HtmlDecode(Line.Substring(intAddDate, 10))
                            If intLastModified > 0 Then mobCMBrowser.PersonalToolbarModifiedDate = HttpUtility.HtmlDecode(Line.Substring(intLastModified, 10))
                            If intID > 0 Then mobCMBrowser.PersonalToolbarID = HttpUtility.HtmlDecode(Line.Substring(intID, 12))
                            If intH_NameBegin > 0 Then mobCMBrowser.PersonalToolbarName = HttpUtility.HtmlDecode(Line.Substring(intH_NameBegin, Line.Length - intH_NameBegin - 5))
                        End If
                        strPath = HttpUtility.HtmlDecode(Line.Substring(intH_NameBegin, Line.IndexOf("</H", intH_NameBegin) - intH_NameBegin))
                        strPathSegment = AddTrailing(strPath, "\"c) + Bookmark.Name + Bookmark.URL + Line2AddComment
                        If Not Me.CMBookmarksTree.ContainsKey(strPathSegment) Then
                            Me.CMBookmarksTree.Add(strPathSegment, strPath)
                            Line2AddComment = strPathSegment
                            Paths.Push(strPath)
                        End If
                    End If
                Case "<!DO"
                    'parse the document type
                    strTag2 = "<!DOCTYPE "
                    intTag = Line.IndexOf(strTag2)
                    If intTag <> -1 Then
                        strLine = Line.Substring(intTag + strTag2.Length)
                        strRetVal = DeleteTrailing(strLine, ">"c)
                        'this is the tag
                        mobCMBrowser.BookmarksDocumentType = strRetVal
                    End If
                Case "<!--"
                    'This file checks out, no need to parse this line
                Case "<MET"
                    'parse the meta tag
                    strTag2 = "<META "
                    intTag = Line.IndexOf(strTag2)
                    If intTag <> -1 Then
                        strLine = Line.Substring(intTag + strTag2.Length)
                        strRetVal = DeleteTrailing(strLine, ">"c)
                        mobCMBrowser.BookmarksMetaTag = strRetVal
                    End If
                Case "</DL"
                    If Paths.Count > 0 Then Paths.Pop()
                Case "</DT"
                    If Paths.Count > 0 Then Paths.Pop()
                Case "<DD>"
                    strComment2Add = Line.Substring(4, Line.Length - 4)
                    If mobCMBrowser.CMBookmarks.ContainsKey(Line2AddComment) Then
                        mobCMBrowser.CMBookmarks.Item(Line2AddComment).Comment = strComment2Add
                    ElseIf String.Compare(mobCMBrowser.PersonalToolbarID, Line2AddComment) = 0 Then
                        mobCMBrowser.PersonalToolbarComments = strComment2Add
                    End If
                Case "<TIT"
                    'is this the page title of the document?
                    strTag2 = "<TITLE>"
                    intTag = Line.IndexOf(strTag2)
                    If intTag <> -1 Then
                        strLine = Line.Substring(intTag + strTag2.Length, Line.Length - (2 * strTag2.Length) - 1)
                        mobCMBrowser.BookmarksPageTitle = strLine
                    End If
                Case "<H1 "
                    'This file checks out, no need to parse this line
                Case "<H1>"
                    'is this the last modification date  of the document?
                    strTag2 = "<H1 LAST_MODIFIED="
                    intTag = Line.IndexOf(strTag2)
                    If intTag <> -1 And intTag > 0 Then
                        strLine = Line.Substring(intTag + strTag2.Length + 1, 10)
                        mobCMBrowser.BookmarksLastModified = strLine
                    Else
                        mobCMBrowser.BookmarksLastModified = ""
                    End If
            End Select
            Return Bookmark
        Catch LocEx As ArgumentOutOfRangeException


        Catch Ex As Exception

        End Try
        Return Bookmark
    End Function
    Private Sub ApplyBank()
        Try
            For Each de As DictionaryEntry In mobDeleteBank
                If CMBookmarks.ContainsKey(de.Key) Then
                    CMBookmarks.Remove(de.Key)
                End If
            Next
            For Each de As DictionaryEntry In mobAddBank
                If Not CMBookmarks.ContainsKey(de.Key) Then
                    CMBookmarks.Add(de.Key, de.Value)
                End If
            Next
        Catch ABEx As Exception
        End Try
    End Sub
    Private Sub objCMWatcher_FileChanged(ByVal FullPath As String) Handles objCMWatcher.FileChanged
        Dim intRetVal As Integer
        Dim strPath As String
        Try
            If gblnAutoSyncSelected Then
                strPath = ""
                strPath = GetCMBookmarksFile()
                intRetVal = String.Compare(FullPath, strPath)
                If intRetVal = 0 Then
                    'reset the timer, keep polling until the file is quiet
                    Select Case gintState
                        Case State.IDLE 'if we just came out of reactivate
                            mobCMBrowser.StopWatch()
                            gintSyncTriggeredBy = BrowserType.Firefox
                            gintState = State.SYNC
                        Case Else

                    End Select
                    ConfigTimers()
                End If
            Else
                gstrStatus = My.Resources.Language.AutoSyncInManual
                mobNotifyIcon.Icon = GetEmbeddedIcon("PriveTro.SyncStale.ico")
                mobNotifyIcon.Text = My.Resources.Language.SynchronizationNeededDoubleClickToSynchronize
            End If
        Catch fcEx As Exception
        End Try
    End Sub
    Friend Function TriggerImportBookmarksHTML(Optional ByVal enableImport As Boolean = False) As Boolean
        Dim strPrefFile As String
        Dim strTempFile As String
        Dim Dir As String = GetCMFavoritesDir()
        Dim file As StreamReader = Nothing
        Dim writer As StreamWriter = Nothing
        Dim LineArray As New ArrayList
        Dim strLine As String = ""
        Dim blnFound As Boolean = False
        Try
            strPrefFile = AddTrailing(Dir, "\"c) + "prefs.js"
            strTempFile = AddTrailing(Dir, "\"c) + "prefs.js.bms"
            file = System.IO.File.OpenText(strPrefFile)
            If System.IO.File.Exists(strTempFile) Then
                Try
                    System.IO.File.Delete(strTempFile)
                    writer = System.IO.File.CreateText(strTempFile)
                Catch CTEx As Exception
                    LogIT("CMBrowser.TriggerImportBookmarksHTML - " + CTEx.ToString, EventLogEntryType.Warning)
                End Try
            Else
                Try
                    writer = System.IO.File.CreateText(strTempFile)
                Catch CFEx As Exception
                    LogIT("CMBrowser.TriggerImportBookmarksHTML - " + CFEx.ToString, EventLogEntryType.Warning)
                End Try
            End If
            If file.BaseStream.Length > 0 Then
                Do While file.Peek() <> -1
                    strLine = Trim(file.ReadLine)
                    If enableImport Then
                        'Turn ON the option to sync with the bookmarks.html file
                        If strLine.Contains("user_pref(""browser.places.importBookmarksHTML") Then
                            strLine = "user_pref(""browser.places.importBookmarksHTML"", true);"
                            blnFound = True
                        End If
                    Else
                        'Turn OFF the option to sync with the bookmarks.html file
                        If strLine.Contains("user_pref(""browser.places.importBookmarksHTML") Then
                            strLine = "user_pref(""browser.places.importBookmarksHTML"", false);"
                            blnFound = True
                        End If
                    End If
                    writer.WriteLine(strLine)
                Loop
            End If
            If blnFound = False Then
                If enableImport Then
                    strLine = "user_pref(""browser.places.importBookmarksHTML"", true);"
                Else
                    strLine = "user_pref(""browser.places.importBookmarksHTML"", false);"
                End If
                writer.WriteLine(strLine)
            End If
            If Not file Is Nothing Then
                file.Close()
                file.Dispose()
                writer.Close()
                writer.Dispose()
            End If
            Try
                System.IO.File.Copy(strPrefFile, strPrefFile + ".bak", True)
            Catch CPEx As Exception
                LogIT("CMBrowser.TriggerImportBookmarksHTML - " + CPEx.ToString, EventLogEntryType.Warning)
            End Try
            Try
                System.IO.File.Copy(strTempFile, strPrefFile, True)
            Catch CBFEx As Exception
                LogIT("CMBrowser.TriggerImportBookmarksHTML - " + CBFEx.ToString, EventLogEntryType.Warning)
            End Try
            Try
                System.IO.File.Delete(strTempFile)
            Catch CTHEx As Exception
                LogIT("CMBrowser.TriggerImportBookmarksHTML - " + CTHEx.ToString, EventLogEntryType.Warning)
            End Try
            Return True
        Catch flex As IO.FileLoadException
            Return False
        Catch fnfex As IO.FileNotFoundException
            Return False
        Catch Ex As Exception
            LogIT("Problem reading proxy settings from 'prefs.js'", EventLogEntryType.Warning)
            Return False
        Finally
        End Try
    End Function
    Friend Function ExportBookmarksHTML(Optional ByVal enableExport As Boolean = False) As Boolean
        Dim strPrefFile As String
        Dim strTempFile As String
        Dim Dir As String = GetCMFavoritesDir()
        Dim file As StreamReader = Nothing
        Dim writer As StreamWriter = Nothing
        Dim LineArray As New ArrayList
        Dim strLine As String = ""
        Dim blnFound As Boolean = False
        Try
            strPrefFile = AddTrailing(Dir, "\"c) + "prefs.js"
            strTempFile = AddTrailing(Dir, "\"c) + "prefs.js.bms"
            file = System.IO.File.OpenText(strPrefFile)
            If System.IO.File.Exists(strTempFile) Then
                Try
                    System.IO.File.Delete(strTempFile)
                    writer = System.IO.File.CreateText(strTempFile)
                Catch CTEx As Exception
                    LogIT("CMBrowser.ExportBookmarksHTML - " + CTEx.ToString, EventLogEntryType.Warning)
                End Try
            Else
                Try
                    writer = System.IO.File.CreateText(strTempFile)
                Catch CFEx As Exception
                    LogIT("CMBrowser.ExportBookmarksHTML - " + CFEx.ToString, EventLogEntryType.Warning)
                End Try
            End If
            If file.BaseStream.Length > 0 Then
                Do While file.Peek() <> -1
                    strLine = Trim(file.ReadLine)
                    If enableExport Then
                        'Turn ON the export to the bookmarks.html file
                        If strLine.Contains("user_pref(""browser.bookmarks.autoExportHTML") Then
                            strLine = "user_pref(""browser.bookmarks.autoExportHTML"", true);"
                            blnFound = True
                        End If
                    Else
                        'Turn OFF the export to the bookmarks.html file
                        If strLine.Contains("user_pref(""browser.bookmarks.autoExportHTML") Then
                            strLine = "user_pref(""browser.bookmarks.autoExportHTML"", false);"
                            blnFound = True
                        End If
                    End If
                    writer.WriteLine(strLine)
                Loop
            End If
            If blnFound = False Then
                If enableExport Then
                    strLine = "user_pref(""browser.bookmarks.autoExportHTML"", true);"
                Else
                    strLine = "user_pref(""browser.bookmarks.autoExportHTML"", false);"
                End If
                writer.WriteLine(strLine)
            End If
            If Not file Is Nothing Then
                file.Close()
                file.Dispose()
                writer.Close()
                file.Dispose()
            End If
            Try
                System.IO.File.Copy(strPrefFile, strPrefFile & ".bak", True)
            Catch CPEx As Exception
                LogIT("CMBrowser.TriggerImportBookmarksHTML - " + CPEx.ToString, EventLogEntryType.Warning)
            End Try
            Try
                System.IO.File.Copy(strTempFile, strPrefFile, True)
            Catch CAEx As ArgumentException
            Catch CBFEx As Exception
            End Try
            Try
                System.IO.File.Delete(strTempFile)
            Catch CTHEx As Exception
                LogIT("CMBrowser.TriggerImportBookmarksHTML - " + CTHEx.ToString, EventLogEntryType.Warning)
            End Try
            Return True
        Catch flex As IO.FileLoadException
            Return False
        Catch fnfex As IO.FileNotFoundException
            Return False
        Catch Ex As Exception
            LogIT("Problem reading proxy settings from 'prefs.js'", EventLogEntryType.Warning)
            Return False
        Finally
        End Try
    End Function
    Private Sub objCMWatcher_FileWatchError(ByVal ErrMsg As String) Handles objCMWatcher.FileWatchError
        LogIT(ErrMsg.ToString, EventLogEntryType.Warning)
    End Sub
End Class
