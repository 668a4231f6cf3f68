Imports System.IO
Imports System.Web
Imports System.Text

Public Class MZBrowser
    Inherits BMSBrowser
#Region "Declarations"
    Private Structure BMBank
        Private mToken As Long
        Private mBookmark As BMSBookmark

        Public Property Token() As String
            Get
                Return mToken
            End Get
            Set(ByVal Value As String)
                mToken = Value
            End Set
        End Property
        Public Property Bookmark() As BMSBookmark
            Get
                Return mBookmark
            End Get
            Set(ByVal Value As BMSBookmark)
                mBookmark = Value
            End Set
        End Property
    End Structure

    Private strInternalFile As String = ""
    Private strBookmarkFile As String = ""

    Public MZBookmarks As New Hashtable() 'Contains all the bookmarks, keyed by "path_to_bookmark" + URL.
    Public MZBookmarksTree As New Hashtable() 'Represents the tree, keyed by ID with the Title being the value
    Public MZBookmarksTitle As String = "" 'The title of the bookmarks file.
    Public WithEvents objMZWatcher As New clsFSW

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

#Region "Properties"
    Public Property PersonalToolbarComments() As String
        Get
            Return mPersonalToolbarComments
        End Get
        Set(ByVal Value As String)
            mPersonalToolbarComments = Value
        End Set
    End Property


    Public Property PersonalToolbarName() As String
        Get
            Return mPersonalToolbarName
        End Get
        Set(ByVal Value As String)
            mPersonalToolbarName = Value
        End Set
    End Property
    Public Property PersonalToolbarModifiedDate() As String
        Get
            Return mPersonalToolbarModifiedDate
        End Get
        Set(ByVal Value As String)
            mPersonalToolbarModifiedDate = Value
        End Set
    End Property
    Public Property PersonalToolbarAddDate() As String
        Get
            Return mPersonalToolbarAddDate
        End Get
        Set(ByVal Value As String)
            mPersonalToolbarAddDate = Value
        End Set
    End Property
    Public Property PersonalToolbarID() As String
        Get
            Return mPersonalToolbarID
        End Get
        Set(ByVal Value As String)
            mPersonalToolbarID = Value
        End Set
    End Property
    Public Property BookmarksCurrentNodeID() As String
        Get
            Return mBookmarksCurrentNodeID
        End Get
        Set(ByVal Value As String)
            mBookmarksCurrentNodeID = Value
        End Set
    End Property

    ''' <summary>
    ''' The last time the page was updated
    ''' </summary>
    Public Property BookmarksLastModified() As String
        Get
            Return mBookmarksLastModified
        End Get
        Set(ByVal Value As String)
            mBookmarksLastModified = Value
        End Set
    End Property
    Public Property BookmarksMetaTag() As String
        Get
            Return mBookmarksMetaTag
        End Get
        Set(ByVal Value As String)
            mBookmarksMetaTag = Value
        End Set
    End Property

    Public Property BookmarksComment() As String
        Get
            Return mBookmarksComment
        End Get
        Set(ByVal Value As String)
            mBookmarksComment = Value
        End Set
    End Property

    Public Property BookmarksDocumentType() As String
        Get
            Return mBookmarksDocType
        End Get
        Set(ByVal Value As String)
            mBookmarksDocType = Value
        End Set
    End Property

    Public Property BookmarksTitle() As String
        Get
            Return mBookmarksTitle
        End Get
        Set(ByVal Value As String)
            mBookmarksTitle = Value
        End Set
    End Property
    ''' <summary>
    ''' Actual page title
    ''' </summary>
    Public Property BookmarksPageTitle() As String
        Get
            Return mBookmarksPageTitle
        End Get
        Set(ByVal Value As String)
            mBookmarksPageTitle = Value
        End Set
    End Property
#End Region

#End Region

    ''' <summary>
    ''' Obtains the Mozilla 1.3 bookmark directory
    ''' </summary>
    Friend ReadOnly Property Directory() As String
        Get
            Return GetMZFavoritesDir()
        End Get
    End Property
    Friend ReadOnly Property Bookmarks() As Hashtable
        Get
            Return Me.MZBookmarks
        End Get
    End Property

    Friend Function CreateWatch() As Boolean
        Try
            If IO.Directory.Exists(GetMZFavoritesDir) Then
                'Set the folder to monitor
                Me.objMZWatcher.FolderToMonitor = GetMZFavoritesDir()

                Me.objMZWatcher.IncludeSubfolders = False

                'Stop the current watch
                Me.objMZWatcher.StopWatch()
                Return True
            End If
            Return False
        Catch ex As System.Exception

            Throw ex
        End Try
    End Function

    Friend Function DestroyWatch() As Boolean
        Try
            If Not objMZWatcher Is Nothing Then
                objMZWatcher = Nothing
                Return True
            End If
            Return False
        Catch ex As System.Exception

            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Sets the watch on the Mozilla bookmarks directory.
    ''' </summary>
    Friend Function StartWatch() As Boolean
        Try
            Me.objMZWatcher.StartWatch()

            Return True
        Catch ex As System.Exception
            Throw ex
        End Try
    End Function
    ''' <summary>
    ''' Stops the Mozilla Favorites watch
    ''' </summary>
    Friend Function StopWatch() As Boolean
        Try
            Me.objMZWatcher.StopWatch()

            Return True
        Catch ex As System.Exception

            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Returns the bookmarks.html file.
    ''' </summary>
    Private Function GetMZBookmarksFile() As String
        Try
            Return AddTrailing(GetMZFavoritesDir, "\") + "bookmarks.html"


        Catch ex As System.Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Returns the ~bookmarks.bms file.
    ''' </summary>
    Private Function GetMZInternalFile() As String
        Try
            Return AddTrailing(GetMZFavoritesDir, "\") + "~bookmarks.bms"


        Catch ex As System.Exception
            Throw ex
        End Try
    End Function

    Friend Function GetMZFavoritesDir() As String
        Try
            If (String.Compare(GetRegistryKey("SyncMozilla"), "True") = 0) Then
                'Perform the hack to deal with Mozilla 1.3
                If File.Exists(GetRegistryKey("MozillaDir") + "\bookmarks.html") Then
                    Return (GetRegistryKey("MozillaDir").ToString)
                Else
                    mstrPath = Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) + "\Mozilla\registry.dat"
                    Dim br As BinaryReader = New BinaryReader(File.OpenRead(mstrPath))
                    Try
                        Dim fil As System.IO.FileInfo
                        fil = New System.IO.FileInfo(mstrPath)
                        Dim fs As System.IO.FileStream = fil.OpenRead()
                        Dim p As Long = fs.Length
                        Dim bytData(CInt(p)) As Byte
                        fs.Read(bytData, 0, CInt(p))
                        fs.Close()
                        Dim LL As String = "directory"
                        Dim strResults As String = System.Text.Encoding.ASCII.GetString(bytData)
                        Dim b1 As Integer = strResults.IndexOf("directory") + 10
                        If b1 > 0 Then
                            Dim b2 As Integer = strResults.IndexOf(".slt") + 4
                            mstrPath = strResults.Substring(b1, _
                                b2 - b1)
                        End If
                        Return (mstrPath)
                    Catch er As ArgumentOutOfRangeException
                        Return ("")
                    Catch ex As Exception
                        Throw ex
                    Finally
                        br.Close()
                        br = Nothing
                    End Try
                End If
            Else
                Return ("")
            End If

        Catch ex As System.InvalidCastException
            Return ("")
        Catch ex As System.IO.FileNotFoundException
            Return ("")
        Catch ex As System.Exception
            Throw ex
        End Try

    End Function
    ''' <summary>
    ''' Gets those preferences for Mozilla/FireFox for Proxy settings.
    ''' </summary>
    Friend Sub GetPreferences()
Dim szMatch As New ArrayList


Dim intftpport As Integer
Dim intftp As Integer
Dim inthttpport As Integer
Dim inthttp As Integer
Dim intsocksport As Integer
Dim intsocks As Integer
Dim intsslport As Integer
Dim intssl As Integer

Dim strftp As String = ""
Dim strftpport As String = ""
Dim strhttp As String = ""
Dim strhttpport As String = ""
Dim strsocks As String = ""
Dim strsocksport As String = ""
Dim strssl As String = ""
Dim strsslport As String = ""

Dim blnSomethingToWrite As Boolean

Dim strPreferences As String
Dim strLine As String
Dim strMozillaFavorites As String = GetMZFavoritesDir()
Dim foStream As IO.StreamReader

        Try
            strPreferences = AddTrailing(strMozillaFavorites, "\") + "prefs.js"
            'Open the file for reading.
            foStream = File.OpenText(strPreferences)
            If foStream.BaseStream.Length > 0 Then
                While foStream.Peek <> -1
                    strLine = Trim(foStream.ReadLine())
                    If strLine.IndexOf("network.proxy.ftp_port") > 0 Then intftpport = strLine.IndexOf("network.proxy.ftp_port") + 25
                    If (strLine.IndexOf("network.proxy.ftp") > 0 And strLine.IndexOf("network.proxy.ftp_port") = -1) Then intftp = strLine.IndexOf("network.proxy.ftp") + 21
                    If strLine.IndexOf("network.proxy.http_port") > 0 Then inthttpport = strLine.IndexOf("network.proxy.http_port") + 26
                    If (strLine.IndexOf("network.proxy.http") > 0 And strLine.IndexOf("network.proxy.http_port") = -1) Then inthttp = strLine.IndexOf("network.proxy.http") + 22
                    If strLine.IndexOf("network.proxy.socks_port") > 0 Then intsocksport = strLine.IndexOf("network.proxy.socks_port") + 27
                    If (strLine.IndexOf("network.proxy.socks""") > 0 And strLine.IndexOf("network.proxy.socks_port") = -1) Then intsocks = strLine.IndexOf("network.proxy.socks") + 23
                    If strLine.IndexOf("network.proxy.ssl_port") > 0 Then intsslport = strLine.IndexOf("network.proxy.ssl_port") + 25
                    If (strLine.IndexOf("network.proxy.ssl") > 0 And strLine.IndexOf("network.proxy.ssl_port") = -1) Then intssl = strLine.IndexOf("network.proxy.ssl") + 21
                    If intftp > 0 Then strftp = strLine.Substring(intftp, _
                        strLine.IndexOf("""", intftp) - intftp)
                    If intftpport > 0 Then strftpport = strLine.Substring(intftpport, _
                        strLine.IndexOf(")", intftpport) - intftpport)
                    If inthttp > 0 Then strhttp = strLine.Substring(inthttp, _
                        strLine.IndexOf("""", inthttp) - inthttp)
                    If inthttpport > 0 Then strhttpport = strLine.Substring(inthttpport, _
                        strLine.IndexOf(")", inthttpport) - inthttpport)
                    If intsocks > 0 Then strsocks = strLine.Substring(intsocks, _
                        strLine.IndexOf("""", intsocks) - intsocks)
                    If intsocksport > 0 Then strsocksport = strLine.Substring(intsocksport, _
                         strLine.IndexOf(")", intsocksport) - intsocksport)
                    If intssl > 0 Then strssl = strLine.Substring(intssl, _
                         strLine.IndexOf("""", intssl) - intssl)
                    If intsslport > 0 Then strsslport = strLine.Substring(intsslport, _
                        strLine.IndexOf(")", intsslport) - intsslport)
                    If strftp <> "" Then
                        SetRegistryKey("FTPProxy", strftp)
                        strftp = ""
                        intftp = 0
                    End If
                    If strftpport <> "" Then
                        SetRegistryKey("FTPProxyPort", strftpport)
                        strftpport = ""
                        intftpport = 0
                    End If
                    If strhttp <> "" Then
                        SetRegistryKey("HTTPProxy", strhttp)
                        strhttp = ""
                        inthttp = 0
                    End If
                    If strhttpport <> "" Then
                        SetRegistryKey("HTTPProxyPort", strhttpport)
                        strhttpport = ""
                        inthttpport = 0
                    End If
                    If strsocks <> "" Then
                        SetRegistryKey("SOCKSProxy", strsocks)
                        strsocks = ""
                        intsocks = 0
                    End If
                    If strsocksport <> "" Then
                        SetRegistryKey("SOCKSProxyPort", strsocksport)
                        strsocksport = ""
                        intsocksport = 0
                    End If
                    If strssl <> "" Then
                        SetRegistryKey("SSLProxy", strssl)
                        strssl = ""
                        intssl = 0
                    End If
                    If strsslport <> "" Then
                        SetRegistryKey("SSLProxyPort", strsslport)
                        strsslport = ""
                        intsslport = 0
                    End If
                End While
            End If
            If Not (foStream Is Nothing) Then
                foStream.Close()
            End If
        Catch ex1 As System.IO.FileLoadException

        Catch ex2 As System.IO.FileNotFoundException

        Catch ex As System.Exception
            LogIT("Problem reading proxy settings from 'prefs.js'", EventLogEntryType.Warning)

        Finally
        End Try

    End Sub

    ''' <summary>
    ''' Parses a line
    ''' </summary>
    Private Function Parseline(ByVal Line As String) As MZBookmark
        Dim intHREF As Integer
        Dim intLast_CharSetPos As Integer
        Dim intLast_VisitPos As Integer
        Dim intFolderAdd_DatePos As Integer
        Dim intLast_ModifiedPos As Integer
        Dim intattr As Integer
        Dim intID As Integer
        Dim intICON As Integer
        Dim intPersonalFolder As Integer
        Dim intfeedurl As Integer
        Dim intShortcut As Integer
        Dim intstartname As Integer
        Dim intendname As Integer
        Dim intTopic As Integer

        Dim strToken As String
        Dim strPath As String = ""
        Dim strHREFName As String
        Dim strtemp As String
        Dim mzReturn As MZBookmark = New MZBookmark()
        Static folderStack As New Stack()
        Dim tarray As System.Array
        Static strComment As String
        Static strCurrentNodeID As String
        Try
            If Line.Length > 0 Then
                strToken = Line.Substring(0, 4)
            Else
                strToken = ""
            End If
            Select Case strToken
                Case "<DL>"
                    strtemp = "ID="
                    intattr = Line.IndexOf(strtemp)
                    If intattr <> -1 Then
                        strToken = Line.Substring(intattr + strtemp.Length)
                    End If
                Case "<DT>"
                    strtemp = "<A HREF="
                    intHREF = Line.IndexOf(strtemp)
                    If intHREF <> -1 Then
                        If Line.IndexOf(" ID=") > 0 Then intID = Line.IndexOf(" ID=") + 5
                        If Line.IndexOf("A HREF=") > 0 Then intHREF = Line.IndexOf("A HREF=") + 8
                        If Line.IndexOf("LAST_CHARSET=") > 0 Then intLast_CharSetPos = Line.IndexOf("LAST_CHARSET=") + 14
                        If Line.IndexOf("LAST_VISIT=") > 0 Then intLast_VisitPos = Line.IndexOf("LAST_VISIT=") + 12
                        If Line.IndexOf("LAST_MODIFIED=") > 0 Then intLast_ModifiedPos = Line.IndexOf("LAST_MODIFIED=") + 15
                        If Line.IndexOf("ICON=") > 0 Then intICON = Line.IndexOf("ICON=") + 6
                        If Line.IndexOf("FEEDURL=") > 0 Then intfeedurl = Line.IndexOf("FEEDURL=") + 9
                        If Line.IndexOf("SHORTCUTURL=") > 0 Then intShortcut = Line.IndexOf("SHORTCUTURL=") + 13
                        intstartname = Line.IndexOf(""">") + 2
                        strHREFName = HttpUtility.HtmlDecode(Line.Substring(intstartname, _
                                                Line.IndexOf("</A>", intstartname) - intstartname))
                        mzReturn.Name = strHREFName
                        If intID > 0 Then mzReturn.ID = Line.Substring(intID, _
                               Line.IndexOf("""", intID) - intID)
                        mzReturn.URL = Line.Substring(intHREF, _
                                                Line.IndexOf("""", intHREF) - intHREF)
                        If intShortcut > 0 Then mzReturn.ShortcutURL = Line.Substring(intShortcut, _
                                               Line.IndexOf("""", intShortcut) - intShortcut)
                        If intfeedurl > 0 Then mzReturn.FeedURL = Line.Substring(intfeedurl, _
                                               Line.IndexOf("""", intfeedurl) - intfeedurl)
                        If intICON > 0 Then mzReturn.Icon = Line.Substring(intICON, _
                            Line.IndexOf("""", intICON) - intICON)
                        If intLast_CharSetPos > 0 Then mzReturn.CharSet = Line.Substring(intLast_CharSetPos, _
                                              Line.IndexOf("""", intLast_CharSetPos) - intLast_CharSetPos)
                        If intLast_VisitPos > 0 Then mzReturn.LastVisit = Line.Substring(intLast_VisitPos, _
                            Line.IndexOf("""", intLast_VisitPos) - intLast_VisitPos)
                        If intLast_ModifiedPos > 0 Then mzReturn.LastModified = Line.Substring(intLast_ModifiedPos, _
                            Line.IndexOf("""", intLast_ModifiedPos) - intLast_ModifiedPos)

                        tarray = folderStack.ToArray()
                        System.Array.Reverse(tarray)
                        For Each tstring As String In tarray
                            strPath = strPath + tstring + "\"
                        Next
                        strPath = DeleteTrailing(strPath, "\")
                        mzReturn.Path = HttpUtility.HtmlDecode(strPath)
                        If strPath = "" Then strPath = "\"
                        strCurrentNodeID = AddTrailing(strPath, "\") + mzReturn.Name + mzReturn.URL
                    End If

                    strtemp = "<H"
                    intattr = Line.IndexOf(strtemp)
                    If intattr <> -1 Then
                        If Line.IndexOf("<H") > 0 Then intTopic = Line.IndexOf("<H") + 1
                        If Line.IndexOf("</H") > 0 Then intendname = Line.IndexOf("</H") + 2
                        If Line.IndexOf(" ID=") > 0 Then intID = Line.IndexOf(" ID=") + 5
                        If Line.IndexOf("LAST_MODIFIED=") > 0 Then intLast_ModifiedPos = Line.IndexOf("LAST_MODIFIED=") + 15
                        If Line.IndexOf("ADD_DATE=") > 0 Then intFolderAdd_DatePos = Line.IndexOf("ADD_DATE=") + 10
                        If Line.IndexOf("LAST_MODIFIED=") > 0 Then intLast_ModifiedPos = Line.IndexOf("LAST_MODIFIED=") + 15
                        If Line.IndexOf("PERSONAL_TOOLBAR_FOLDER=") > 0 Then intPersonalFolder = Line.IndexOf("PERSONAL_TOOLBAR_FOLDER=") + 25
                        If Line.IndexOf("""" + ">") > 0 Then intstartname = Line.IndexOf("""" + ">") + 2
                        If intTopic > 0 Then strtemp = Line.Substring(intTopic, _
                                                Line.IndexOf(" ", intTopic) - intTopic)
                        If intPersonalFolder > 0 Then mzReturn.IsPersonalFolder = HttpUtility.HtmlDecode( _
                            RemoveQuotes(Line.Substring(intPersonalFolder, 5)))
                        If String.Compare(mzReturn.IsPersonalFolder, "true") = 0 Then
                            If intFolderAdd_DatePos > 0 Then mobMZBrowser.PersonalToolbarAddDate = HttpUtility.HtmlDecode( _
                                                               Line.Substring(intFolderAdd_DatePos, 10))
                            If intLast_ModifiedPos > 0 Then mobMZBrowser.PersonalToolbarModifiedDate = HttpUtility.HtmlDecode( _
                                  Line.Substring(intLast_ModifiedPos, 10))
                            If intID > 0 Then mobMZBrowser.PersonalToolbarID = HttpUtility.HtmlDecode( _
                                         Line.Substring(intID, 12))
                            If intstartname > 0 Then mobMZBrowser.PersonalToolbarName = HttpUtility.HtmlDecode( _
                              Line.Substring(intstartname, Line.Length - intstartname - 5))
                        End If
                        strHREFName = Line.Substring(intID, _
                                                Line.IndexOf("""", intID) - intID)
                        strPath = HttpUtility.HtmlDecode(Line.Substring(intstartname, _
                                               Line.IndexOf("</H", intstartname) - intstartname))
                        If Not MZBookmarksTree.ContainsKey(strHREFName) Then
                            MZBookmarksTree.Add(strHREFName, strPath)
                            strCurrentNodeID = strHREFName
                            folderStack.Push(strPath)
                        End If
                    End If


                Case "<!DO"
                    strtemp = "<!DOCTYPE "
                    intattr = Line.IndexOf(strtemp)
                    If intattr <> -1 Then
                        strToken = DeleteTrailing(Line.Substring(intattr + strtemp.Length), ">")
                        mobMZBrowser.BookmarksDocumentType = strToken
                    End If
                Case "<!--"
                    Exit Select

                Case "<MET"
                    strtemp = "<META "
                    intattr = Line.IndexOf(strtemp)
                    If intattr <> -1 Then
                        strToken = DeleteTrailing(Line.Substring(intattr + strtemp.Length), ">")
                        mobMZBrowser.BookmarksMetaTag = strToken
                    End If
                Case "</DL"
                    If folderStack.Count > 0 Then
                        folderStack.Pop()
                    End If

                Case "</DT"
                    If folderStack.Count > 0 Then
                        folderStack.Pop()
                    End If
                Case "<DD>"
                    strComment = Line.Substring(4, Line.Length - 4)
                    If mobMZBrowser.MZBookmarks.ContainsKey(strCurrentNodeID) Then
                        mobMZBrowser.MZBookmarks.Item(strCurrentNodeID).Comment = strComment
                    Else
                        If String.Compare(mobMZBrowser.PersonalToolbarID, strCurrentNodeID) = 0 Then
                            mobMZBrowser.PersonalToolbarComments = strComment
                        End If
                    End If

                Case "<TIT"
                    strtemp = "<TITLE>"
                    intattr = Line.IndexOf(strtemp)
                    If intattr <> -1 Then
                        strToken = Line.Substring(intattr + strtemp.Length, Line.Length - (2 * strtemp.Length + 1))
                        mobMZBrowser.BookmarksPageTitle = strToken
                    End If

                Case "<H1 "
                    Exit Select
                Case "<H1>"
                    strtemp = "<H1 LAST_MODIFIED="
                    intattr = Line.IndexOf(strtemp)
                    If intattr <> -1 And intattr > 0 Then
                        strToken = Line.Substring(intattr + strtemp.Length + 1, 10)
                        mobMZBrowser.BookmarksLastModified = strToken
                    Else
                        mobMZBrowser.BookmarksLastModified = ""
                    End If

            End Select
            Return mzReturn
        Catch ex1 As ArgumentOutOfRangeException
        Catch ex As System.Exception
            Throw ex
        End Try
        Return mzReturn
    End Function

    Private mstrIndentation As String = ""
    Private AddStack As New Stack()
    Private DeleteStack As New Stack()
    Private Write As New MZWriteFile

    Private Sub objMZWatcher_FileChanged(ByVal FullPath As String) Handles objMZWatcher.FileChanged
        If gblnAutoSyncSelected Then
            Dim intCheck As Integer
            Dim strMZFavorites As String = ""
            strMZFavorites = GetMZBookmarksFile()
            intCheck = String.Compare(FullPath, strMZFavorites)
            If intCheck = 0 Then
                Select Case gintState
                    Case State.IDLE
                        mobMZBrowser.StopWatch()
                        gintSyncTriggeredBy = BrowserType.Mozilla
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

    Private Sub objMZWatcher_FileWatchError(ByVal ErrMsg As String) Handles objMZWatcher.FileWatchError
        LogIT(ErrMsg.ToString, EventLogEntryType.Warning)
    End Sub

    Friend Function GetPref(ByVal strKey As String) As String
        For Each s As String In splitPrefsJS
        Next

    End Function

    Public Sub New()
        MyBase.New()

        Try
            strInternalFile = GetMZInternalFile()
            strBookmarkFile = GetMZBookmarksFile()
            If File.Exists(strInternalFile) Then File.Delete(strInternalFile)
        Catch ex As System.Exception
            LogIT("MZBrowser.New (Exception) - " + ex.ToString, EventLogEntryType.Warning)
        End Try
    End Sub

    ''' <summary>
    ''' Loads the bookmarks.html file into the RAM based working set (MZBookmarks and,
    ''' through Parseline, MZBookmarksTree). A file that cannot be read keeps the previous set.
    ''' </summary>
    Public Sub LoadFavorites()
        Dim foStream As IO.StreamReader = Nothing
        Dim mzBookmark As MZBookmark
        Dim strKey As String
        Dim strMZFavorites As String = GetMZBookmarksFile()
        Try
            If Not File.Exists(strMZFavorites) Then
                LogIT(My.Resources.Language.MozillaBookmarksHTMLFoundMissing + " - " + strMZFavorites, EventLogEntryType.Warning)
                Exit Sub
            End If
            foStream = File.OpenText(strMZFavorites)
            gstrStatus = My.Resources.Language.LoadingMZFavorites
            Me.MZBookmarks.Clear()
            Me.MZBookmarksTree.Clear()

            While foStream.Peek <> -1
                'Parseline keeps the folder stack, fills MZBookmarksTree and the <DD> comments
                mzBookmark = Parseline(Trim(foStream.ReadLine()))
                If Not (mzBookmark Is Nothing) AndAlso Not (mzBookmark.Name Is Nothing) AndAlso Not (mzBookmark.URL Is Nothing) Then
                    If mzBookmark.Path = "" Then mzBookmark.Path = "\"
                    strKey = AddTrailing(mzBookmark.Path, "\") + mzBookmark.Name + mzBookmark.URL
                    If Not Me.MZBookmarks.ContainsKey(strKey) Then Me.MZBookmarks.Add(strKey, mzBookmark)
                End If
            End While
        Catch ex As System.Exception
            LogIT("MZBrowser.LoadFavorites (Exception) - " + ex.ToString, EventLogEntryType.Warning)
        Finally
            If Not (foStream Is Nothing) Then foStream.Close()
        End Try
    End Sub

    ''' <summary>
    ''' Returns the lines of the profile's prefs.js (none when it cannot be read).
    ''' </summary>
    Private Function splitPrefsJS() As String()
        Try
            Return File.ReadAllLines(AddTrailing(GetMZFavoritesDir, "\") + "prefs.js")
        Catch ex As System.Exception
            Return New String() {}
        End Try
    End Function

    ''' <summary>
    ''' Creates a bookmark file.
    ''' </summary>
    Friend Function WriteFavorites() As Boolean
        Dim owrite As StreamWriter = Nothing
        Dim strCommentline As String
        Try

            Try
                'now write the Favorites
                'Bookmark File
                gstrStatus = My.Resources.Language.WritingMozillaBookmarks

                If IsRunning(BrowserType.Mozilla) Then
                    If gintSyncTriggeredBy <> BrowserType.Mozilla Then
                        'Write to the file if Mozilla is running
                        owrite = File.CreateText(strInternalFile)
                        garrIsBrowserCurrent(BrowserType.Mozilla) = False
                    Else
                        If File.Exists(strInternalFile) Then
                            garrIsBrowserCurrent(BrowserType.Mozilla) = False
                        Else
                            garrIsBrowserCurrent(BrowserType.Mozilla) = True
                        End If
                        Return True
                    End If
                Else
                    If gintSyncTriggeredBy <> BrowserType.Mozilla Then
                        File.Copy(strBookmarkFile, strBookmarkFile + ".bms.bak", True)
                        owrite = File.CreateText(strBookmarkFile + ".bms.tmp")
                    Else
                        If File.Exists(strInternalFile) Then
                            File.Copy(strBookmarkFile, strBookmarkFile + ".bms.bak", True)
                            File.Copy(strInternalFile, strBookmarkFile, True)
                            File.Delete(strInternalFile)
                            garrIsBrowserCurrent(BrowserType.Mozilla) = True
                            Return True
                        Else
                            Return True
                        End If

                    End If
                End If

                'write out header stuff.  ~ bookmarks.bms has a nonstandard meta tag
                If gblnWriteXBELControlFile Then ControlFile.Write(MZBookmarks, BrowserType.Mozilla)
                owrite.WriteLine("<!DOCTYPE " + mobMZBrowser.BookmarksDocumentType + ">")

                strCommentline = "<!-- This file was automatically generated by PriveTro." + vbCrLf + _
                    "     It will be read and overwritten." + vbCrLf + _
                    "     DO NOT EDIT! -->"
                owrite.WriteLine(strCommentline)
                owrite.WriteLine("<META " + mobMZBrowser.BookmarksMetaTag + ">")
                owrite.WriteLine("<TITLE>" + mobMZBrowser.BookmarksPageTitle + "</TITLE>")
                owrite.WriteLine("<H1 LAST_MODIFIED=""" + mobMZBrowser.BookmarksLastModified + _
                    """" + ">" + mobMZBrowser.BookmarksPageTitle + "</H1>" + vbCrLf)

                Dim NodeCount As Integer = BookTree.tvPopup.GetNodeCount(False)
                Dim bmsb1 As BMSBookmark
                Dim slist As SortedList

                If NodeCount > 0 Then
                    bmsb1 = New BMSBookmark
                    slist = New SortedList
                    WriteAllMenuNodes(BookTree.tvPopup.Nodes, owrite)

                Else
                    LogIT("Internal master Bookmark table is empty, Mozilla write failed", EventLogEntryType.Warning)
                    Return False
                End If

                owrite.Close()

                If Not IsRunning(BrowserType.Mozilla) Then
                    If Not gintSyncTriggeredBy = BrowserType.Mozilla Then
                        File.Copy(strBookmarkFile + ".bms.tmp", strBookmarkFile, True)
                        File.Delete(strBookmarkFile + ".bms.tmp")
                        garrIsBrowserCurrent(BrowserType.Mozilla) = True
                    End If
                End If
                If Not (owrite Is Nothing) Then
                    owrite.Close()
                    owrite = Nothing
                End If
                Return (True)
            Catch ex1 As IOException
                Return (False)
            Catch ex As Exception
                Throw ex

            End Try
        Finally
            If owrite IsNot Nothing Then owrite.Close()
        End Try
    End Function

    Friend Sub WriteAllMenuNodes(ByVal Nodes As TreeNodeCollection, ByVal oWrite As StreamWriter)
        Dim nod As TreeNode
        Try

            For Each nod In Nodes
                If nod.Nodes.Count > 0 Then
                    If String.Compare(nod.Text, "Favorites") = 0 Then
                        WriteMenuNodes(nod.Nodes, oWrite)
                    End If
                End If
            Next

        Catch ex As Exception
            Throw ex
        End Try
    End Sub
    ''' <summary>
    ''' Writes the child Nodes
    ''' </summary>
    ''' <param name="Nodes"></param>
    Friend Function WriteMenuNodes(ByVal Nodes As TreeNodeCollection, _
    ByVal owrite As StreamWriter) As Boolean

        Dim arrFields As Array
        Dim strPath As String
        Dim tnode As TreeNode
        Dim bmSBookmark As BMSBookmark
        Dim strID As String

        Try
            owrite.Write(Write.OpenList)

            For Each tnode In Nodes
                bmSBookmark = New BMSBookmark
                If Not tnode.Tag Is Nothing Then
                    bmSBookmark = CType(tnode.Tag, BMSBookmark)
                    If bmSBookmark.URL <> "" Then
                        arrFields = (Split(tnode.FullPath, "\"))
                        strPath = DeleteLeading( _
                            tnode.FullPath.Remove(0, CInt(arrFields(0).length)), "\")
                        If InStr(strPath, "\") = 0 Then strPath = "\" + strPath 'Root bookmarks are keyed "\" + Name + URL

                        If MZBookmarks.ContainsKey(strPath + bmSBookmark.URL) Then
                            bmSBookmark = MZBookmarks.Item(strPath + bmSBookmark.URL)
                        End If
                        owrite.Write(Write.OpenTerm + "<A HREF=""" + bmSBookmark.URL + """")
                        If bmSBookmark.ShortcutURL <> "" Then owrite.Write(" SHORTCUTURL=""" + bmSBookmark.ShortcutURL + """")
                        If bmSBookmark.Icon <> "" Then owrite.Write(" ICON=""" + bmSBookmark.Icon + """")
                        If bmSBookmark.LastModified <> "" Then owrite.Write(" LAST_MODIFIED=""" + bmSBookmark.LastModified + """")
                        If bmSBookmark.LastVisit <> "" Then owrite.Write(" LAST_VISIT=""" + bmSBookmark.LastVisit + """")
                        If bmSBookmark.CharSet <> "" Then owrite.Write(" LAST_CHARSET=""" + bmSBookmark.CharSet + """")
                        If bmSBookmark.FeedURL <> "" Then owrite.Write(" FEEDURL=""" + bmSBookmark.FeedURL + """")
                        If bmSBookmark.ID <> "" Then owrite.Write(" ID=""" + bmSBookmark.ID + """")
                        owrite.Write(">" + HttpUtility.HtmlEncode(bmSBookmark.Name) + "</A>" & vbCrLf)
                        If bmSBookmark.Comment <> "" Then owrite.WriteLine("<DD>" + bmSBookmark.Comment)
                    Else
                        'This is a topic
                        owrite.Write(Write.OpenTerm)
                        owrite.Write(tnode.Text)
                    End If

                Else
                    'This is a topic
                    owrite.Write(Write.OpenTerm)
                    If String.Compare(mobMZBrowser.mPersonalToolbarName, tnode.Text) = 0 Then
                        owrite.Write("<H3")
                        If mobMZBrowser.PersonalToolbarAddDate <> "" Then owrite.Write(" ADD_DATE=""" _
                            + mobMZBrowser.mPersonalToolbarAddDate + """")
                        If mobMZBrowser.PersonalToolbarModifiedDate <> "" Then owrite.Write(" LAST_MODIFIED=""" _
                            + mobMZBrowser.mPersonalToolbarModifiedDate + """")
                        owrite.Write(" PERSONAL_TOOLBAR_FOLDER=""true""")
                        If mobMZBrowser.PersonalToolbarID <> "" Then owrite.Write(" ID=""" _
                            + mobMZBrowser.mPersonalToolbarID + """")
                        owrite.Write(">" + HttpUtility.HtmlEncode(tnode.Text) + "</H3>" & vbCrLf)
                        If mobMZBrowser.PersonalToolbarComments <> "" _
                        Then owrite.WriteLine("<DD>" + mobMZBrowser.PersonalToolbarComments)
                    Else
                        'create a unique ID for the folder
                        strID = "rdf:#$" + BMSEncrypt.GetUniqueID
                        owrite.Write("<H3 ID=""" + strID + """>" + HttpUtility.HtmlEncode(tnode.Text) + "</H3>" + vbCrLf)
                    End If

                    WriteMenuNodes(tnode.Nodes, owrite)
                End If

            Next
            owrite.Write(Write.CloseList)
        Catch ex As Exception
            Throw ex
        End Try

    End Function

End Class
