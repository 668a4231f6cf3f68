Imports System.Xml.Serialization

Public Class OPBrowser
    Inherits BMSBrowser

#Region "Public Properties"
    Public OPBookmarks As New Hashtable()
    Public OPBookmarksTree As New Hashtable()
    Public OPBookmarksTitle As String = ""
    Public WithEvents objOPWatcher As New clsFSW
    Dim mstrPath As String = ""
    Private mBookmarksTitle As String = ""
    Private mBookmarksPageTitle As String = ""
    Private mBookmarksDocType As String = ""
    Private mBookmarksComment As String = ""
    Private mBookmarksMetaTag As String = ""
    Private mBookmarksLastModified As String = ""
    Private mBookmarksCurrentNodeID As String = ""     'Incremental Node ID
    Private mPersonalToolbarName As String = ""
    Private mPersonalToolbarModifiedDate As String = ""
    Private mPersonalToolbarAddDate As String = ""
    Private mPersonalToolbarID As String = ""
    Private mPersonalToolbarComments As String = ""
    Private mstrIndentation As String = ""
    Private AddStack As New Stack()
    Private DeleteStack As New Stack()
#End Region

#Region "Private Properties"
    Private Write As New OPWriteFile
#End Region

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

    Private Structure OPFolder
        Private mID As String
        Private mCreated As String
        Private mActive As String
        Private mTrash As String
        Private mName As String
        Private mOrder As String
        Private mOnPersonalBar As String
        Private mPersonalBarPosition As String
        Private mExpanded As String
        Private mTrashFolder As String
        Public Property ID() As String
            Get
                Return mID
            End Get
            Set(ByVal Value As String)
                mID = Value
            End Set
        End Property
        Public Property Created() As String
            Get
                Return mCreated
            End Get
            Set(ByVal Value As String)
                mCreated = Value
            End Set
        End Property
        Public Property Active() As String
            Get
                Return mActive
            End Get
            Set(ByVal Value As String)
                mActive = Value
            End Set
        End Property
        Public Property Trash() As String
            Get
                Return mTrash
            End Get
            Set(ByVal Value As String)
                mTrash = Value
            End Set
        End Property
        Public Property Name() As String
            Get
                Return mName
            End Get
            Set(ByVal Value As String)
                mName = Value
            End Set
        End Property
        Public Property Order() As String
            Get
                Return mOrder
            End Get
            Set(ByVal Value As String)
                mOrder = Value
            End Set
        End Property
        Public Property OnPersonalBar() As String
            Get
                Return mOnPersonalBar
            End Get
            Set(ByVal Value As String)
                mOnPersonalBar = Value
            End Set
        End Property
        Public Property PersonalBarPosition() As String
            Get
                Return mPersonalBarPosition
            End Get
            Set(ByVal Value As String)
                mPersonalBarPosition = Value
            End Set
        End Property
        Public Property Expanded() As String
            Get
                Return mExpanded
            End Get
            Set(ByVal Value As String)
                mExpanded = Value
            End Set
        End Property
        Public Property TrashFolder() As String
            Get
                Return mTrashFolder
            End Get
            Set(ByVal Value As String)
                mTrashFolder = Value
            End Set
        End Property
    End Structure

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

    Public Property BookmarksPageTitle() As String
        Get
            Return mBookmarksPageTitle
        End Get
        Set(ByVal Value As String)
            mBookmarksPageTitle = Value
        End Set
    End Property

#Region "Public Functions"
    ' Properties
    Friend ReadOnly Property Directory() As String
        Get
            Return (GetOPFavoritesDir())
        End Get
    End Property

    Friend ReadOnly Property Bookmarks() As Hashtable
        Get
            Return (OPBookmarks)
        End Get
    End Property

    ' Methods
    Friend Function CreateWatch() As Boolean
        Try
            'Determine if the Opera folder exists 
            If System.IO.Directory.Exists(GetOPFavoritesDir()) Then
                objOPWatcher.FolderToMonitor = GetOPFavoritesDir()
                'only monitor favorites, not any subdirectories
                objOPWatcher.IncludeSubfolders = False
                objOPWatcher.StopWatch()  'Stops watch by default
                Return (True)
            Else
                Return (False)
            End If
        Catch exc As Exception
            Throw exc
        End Try
    End Function
    Friend Function DestroyWatch() As Boolean
        Try
            If objOPWatcher IsNot Nothing Then
                objOPWatcher = Nothing
                Return (True)
            Else
                Return (False)
            End If
        Catch exc As Exception
            Throw exc
        End Try
    End Function
    Friend Function StartWatch() As Boolean
        Try
            objOPWatcher.StartWatch()
            Return (True)
        Catch exc As Exception
            Throw exc
        End Try
    End Function
    Friend Function StopWatch() As Boolean
        Try
            objOPWatcher.StopWatch()
            Return (True)
        Catch exc As Exception
            Throw exc
        End Try
    End Function

    Private Function GetOPBookmarksFile() As String
        Try
            Return (AddTrailing(GetOPFavoritesDir(), "\"c) & "bookmarks.adr")
        Catch exc As Exception
            Throw exc
        End Try
    End Function

    Friend Function GetOPFavoritesDir() As String
        Try
            ' Check the (bool) value whether or not to Sync Opera
            If String.Compare(GetRegistryKey("SyncOpera"), "True") = 0 Then
                'See if the file exists in the expected location using the 
                'Registry entry 
                If System.IO.File.Exists(GetRegistryKey("OperaDir") + "\bookmarks.adr") Then
                    Return (GetRegistryKey("OperaDir").ToString)
                Else
                    SetRegistryKey("OperaDir", System.Environment.GetFolderPath(System.Environment.SpecialFolder.ApplicationData) & "\Opera\Opera\")
                    Return (GetRegistryKey("OperaDir").ToString)
                End If
            Else
                Return ""
            End If
        Catch
            LogIT("Problem getting Opera Favorites dir in GetOPFavoritesDir", EventLogEntryType.Warning)
            Return ("")
        End Try
    End Function

    Friend Sub GetPreferences()
        '****************************************
        ' Get Preferences from Opera
        '****************************************
        Dim intFTPRulesStart As Integer
        Dim intFTPPortRulesStart As Integer
        Dim intHTTPProxyRulesStart As Integer
        Dim intHTTPProxyPortRulesStart As Integer
        Dim intSOCKSProxyRulesStart As Integer
        Dim intSOCKSProxyPortRulesStart As Integer
        Dim intSSLProxyRulesStart As Integer
        Dim intSSLProxyPortRulesStart As Integer
        Dim strFTPProxy As String = ""
        Dim strFTPProxyPort As String = ""
        Dim strHTTPProxy As String = ""
        Dim strHTTPProxyPort As String = ""
        Dim strSOCKSProxy As String = ""
        Dim strSOCKSProxyPort As String = ""
        Dim strSSLProxy As String = ""
        Dim strSSLProxyPort As String = ""
        Dim strLine As String
        Dim objStreamReader As System.IO.StreamReader
        Dim fle As String
        Dim strPath As String = GetOPFavoritesDir()
        Try
            fle = AddTrailing(strPath, "\"c) & "prefs.js"
            objStreamReader = System.IO.File.OpenText(fle)
            If objStreamReader.BaseStream.Length > 0 Then
                While objStreamReader.Peek <> -1
                    strLine = Trim(objStreamReader.ReadLine)
                    If strLine.IndexOf("network.proxy.ftp_port") > 0 Then
                        intFTPPortRulesStart = strLine.IndexOf("network.proxy.ftp_port") + 25
                    End If
                    If strLine.IndexOf("network.proxy.ftp") > 0 And strLine.IndexOf("network.proxy.ftp_port") = -1 Then
                        intFTPRulesStart = strLine.IndexOf("network.proxy.ftp") + 21
                    End If
                    If strLine.IndexOf("network.proxy.http_port") > 0 Then
                        intHTTPProxyPortRulesStart = strLine.IndexOf("network.proxy.http_port") + 26
                    End If
                    If strLine.IndexOf("network.proxy.http") > 0 And strLine.IndexOf("network.proxy.http_port") = -1 Then
                        intHTTPProxyRulesStart = strLine.IndexOf("network.proxy.http") + 22
                    End If
                    If strLine.IndexOf("network.proxy.socks_port") > 0 Then
                        intSOCKSProxyPortRulesStart = strLine.IndexOf("network.proxy.socks_port") + 27
                    End If
                    If strLine.IndexOf("network.proxy.socks""") > 0 And strLine.IndexOf("network.proxy.socks_port") = -1 Then
                        intSOCKSProxyRulesStart = strLine.IndexOf("network.proxy.socks") + 23
                    End If
                    If strLine.IndexOf("network.proxy.ssl_port") > 0 Then
                        intSSLProxyPortRulesStart = strLine.IndexOf("network.proxy.ssl_port") + 25
                    End If
                    If strLine.IndexOf("network.proxy.ssl") > 0 And strLine.IndexOf("network.proxy.ssl_port") = -1 Then
                        intSSLProxyRulesStart = strLine.IndexOf("network.proxy.ssl") + 21
                    End If
                    ' set the type variables to the value found in the file
                    If intFTPRulesStart > 0 Then strFTPProxy = strLine.Substring(intFTPRulesStart, strLine.IndexOf("""", intFTPRulesStart) - intFTPRulesStart)
                    If intFTPPortRulesStart > 0 Then strFTPProxyPort = strLine.Substring(intFTPPortRulesStart, strLine.IndexOf(")", intFTPPortRulesStart) - intFTPPortRulesStart)
                    If intHTTPProxyRulesStart > 0 Then strHTTPProxy = strLine.Substring(intHTTPProxyRulesStart, strLine.IndexOf("""", intHTTPProxyRulesStart) - intHTTPProxyRulesStart)
                    If intHTTPProxyPortRulesStart > 0 Then strHTTPProxyPort = strLine.Substring(intHTTPProxyPortRulesStart, strLine.IndexOf(")", intHTTPProxyPortRulesStart) - intHTTPProxyPortRulesStart)
                    If intSOCKSProxyRulesStart > 0 Then strSOCKSProxy = strLine.Substring(intSOCKSProxyRulesStart, strLine.IndexOf("""", intSOCKSProxyRulesStart) - intSOCKSProxyRulesStart)
                    If intSOCKSProxyPortRulesStart > 0 Then strSOCKSProxyPort = strLine.Substring(intSOCKSProxyPortRulesStart, strLine.IndexOf(")", intSOCKSProxyPortRulesStart) - intSOCKSProxyPortRulesStart)
                    If intSSLProxyRulesStart > 0 Then strSSLProxy = strLine.Substring(intSSLProxyRulesStart, strLine.IndexOf("""", intSSLProxyRulesStart) - intSSLProxyRulesStart)
                    If intSSLProxyPortRulesStart > 0 Then strSSLProxyPort = strLine.Substring(intSSLProxyPortRulesStart, strLine.IndexOf(")", intSSLProxyPortRulesStart) - intSSLProxyPortRulesStart)

                    ' Reset the start variable so the value isn't double counted
                    If strFTPProxy <> "" Then
                        SetRegistryKey("FTPProxy", strFTPProxy)
                        strFTPProxy = ""
                        intFTPRulesStart = 0
                    End If
                    If strFTPProxyPort <> "" Then
                        SetRegistryKey("FTPProxyPort", strFTPProxyPort)
                        strFTPProxyPort = ""
                        intFTPPortRulesStart = 0
                    End If
                    If strHTTPProxy <> "" Then
                        SetRegistryKey("HTTPProxy", strHTTPProxy)
                        strHTTPProxy = ""
                        intHTTPProxyRulesStart = 0
                    End If
                    If strHTTPProxyPort <> "" Then
                        SetRegistryKey("HTTPProxyPort", strHTTPProxyPort)
                        strHTTPProxyPort = ""
                        intHTTPProxyPortRulesStart = 0
                    End If
                    If strSOCKSProxy <> "" Then
                        SetRegistryKey("SOCKSProxy", strSOCKSProxy)
                        strSOCKSProxy = ""
                        intSOCKSProxyRulesStart = 0
                    End If
                    If strSOCKSProxyPort <> "" Then
                        SetRegistryKey("SOCKSProxyPort", strSOCKSProxyPort)
                        strSOCKSProxyPort = ""
                        intSOCKSProxyPortRulesStart = 0
                    End If
                    If strSSLProxy <> "" Then
                        SetRegistryKey("SSLProxy", strSSLProxy)
                        strSSLProxy = ""
                        intSSLProxyRulesStart = 0
                    End If
                    If strSSLProxyPort <> "" Then
                        SetRegistryKey("SSLProxyPort", strSSLProxyPort)
                        strSSLProxyPort = ""
                        intSSLProxyPortRulesStart = 0
                    End If
                End While
            End If
        Catch objFileIOError As System.IO.FileLoadException
            Exit Sub
        Catch objFileNotFound As System.IO.FileNotFoundException
            Exit Sub
        Catch
            LogIT("Problem reading proxy settings from 'prefs.js'", EventLogEntryType.Warning)
        Finally
            If objStreamReader IsNot Nothing Then objStreamReader.Close()
        End Try
    End Sub

    Public Sub LoadFavorites()
        '****************************************
        ' Load the Opera hotlist (bookmarks.adr) into OPBookmarks and OPBookmarksTree
        '****************************************
        Dim objStreamReader As System.IO.StreamReader = Nothing
        Dim strFile As String = GetOPBookmarksFile()
        Dim stkFolders As New Stack         'Names of the open folders
        Dim strLine As String
        Dim strPath As String
        Dim strKey As String
        Dim strValue As String
        Dim arrPath() As Object
        Dim intBlock As Integer = 0         '0 = none, 1 = #FOLDER, 2 = #URL block being read
        Dim OPFolderNode As New OPFolder
        Dim objBookmark As New OPBookmark
        Try
            If Not System.IO.File.Exists(strFile) Then
                LogIT("OPBrowser.LoadFavorites - " & strFile & " not found", EventLogEntryType.Warning)
                Exit Sub
            End If
            objStreamReader = System.IO.File.OpenText(strFile)
            gstrStatus = My.Resources.Language.LoadingOPFavorites
            'Cleared only once the file is open: a file that cannot be read keeps the previous set
            OPBookmarks.Clear()
            OPBookmarksTree.Clear()
            'The first line is the hotlist header, WriteFavorites writes it back
            BookmarksPageTitle = objStreamReader.ReadLine()
            Do
                strLine = objStreamReader.ReadLine()
                'A blank line, the next block, a folder end or the end of file completes the block
                If intBlock <> 0 AndAlso (strLine Is Nothing OrElse Trim(strLine) = "" OrElse strLine.StartsWith("#") OrElse Trim(strLine) = "-") Then
                    arrPath = stkFolders.ToArray()
                    System.Array.Reverse(arrPath)
                    strPath = Join(arrPath, "\")
                    If intBlock = 1 Then
                        'Keyed as WriteMenuNodes looks folders up: the folder path below Favorites
                        strKey = DeleteLeading(strPath & "\" & OPFolderNode.Name, "\"c)
                        If Not OPBookmarksTree.ContainsKey(strKey) Then OPBookmarksTree.Add(strKey, OPFolderNode)
                        stkFolders.Push(OPFolderNode.Name)
                    ElseIf objBookmark.Name = "" Or objBookmark.URL = "" Then
                        LogIT(My.Resources.Language.EmptyBookmarkFoundInOperaHotlist & " - " & objBookmark.Name & objBookmark.URL, EventLogEntryType.Information)
                    Else
                        If strPath = "" Then strPath = "\"
                        objBookmark.Path = strPath
                        strKey = AddTrailing(objBookmark.Path, "\"c) & objBookmark.Name & objBookmark.URL
                        If Not OPBookmarks.ContainsKey(strKey) Then OPBookmarks.Add(strKey, objBookmark)
                    End If
                    intBlock = 0
                End If
                If strLine Is Nothing Then Exit Do

                If strLine.StartsWith("#FOLDER") Then
                    OPFolderNode = New OPFolder
                    intBlock = 1
                ElseIf strLine.StartsWith("#URL") Then
                    objBookmark = New OPBookmark
                    intBlock = 2
                ElseIf Trim(strLine) = "-" Then
                    If stkFolders.Count > 0 Then stkFolders.Pop()
                ElseIf strLine.StartsWith("Options:") Then
                    BookmarksMetaTag = strLine
                ElseIf intBlock <> 0 AndAlso strLine.IndexOf("=") > 0 Then
                    'Tab indented KEY=value; the value runs to the end of the line
                    strLine = strLine.TrimStart()
                    strKey = strLine.Substring(0, strLine.IndexOf("="))
                    strValue = strLine.Substring(strLine.IndexOf("=") + 1)
                    If intBlock = 1 Then
                        Select Case strKey
                            Case "ID" : OPFolderNode.ID = strValue
                            Case "NAME" : OPFolderNode.Name = strValue
                            Case "ORDER" : OPFolderNode.Order = strValue
                            Case "CREATED" : OPFolderNode.Created = strValue
                            Case "TRASH FOLDER" : OPFolderNode.TrashFolder = strValue
                            Case "ON PERSONALBAR" : OPFolderNode.OnPersonalBar = strValue
                            Case "PERSONALBAR_POS" : OPFolderNode.PersonalBarPosition = strValue
                        End Select
                    Else
                        'The names WriteMenuNodes writes each bookmark member under
                        Select Case strKey
                            Case "ID" : objBookmark.ID = strValue
                            Case "NAME" : objBookmark.Name = strValue
                            Case "URL" : objBookmark.URL = strValue
                            Case "ORDER" : objBookmark.SortPosition = strValue
                            Case "CREATED" : objBookmark.LastModified = strValue
                            Case "ON PERSONALBAR" : objBookmark.OnPersonalBar = strValue
                            Case "PERSONALBAR_POS" : objBookmark.PersonalBarPosition = strValue
                        End Select
                    End If
                End If
            Loop
        Catch exc As Exception
            LogIT("OPBrowser.LoadFavorites - " & exc.ToString, EventLogEntryType.Warning)
        Finally
            If objStreamReader IsNot Nothing Then objStreamReader.Close()
        End Try
    End Sub

    Friend Function WriteFavorites() As Boolean
        Dim owrite As System.IO.StreamWriter
        Dim BookStack As New Stack
        Try
            gstrStatus = My.Resources.Language.WritingOperaBookmarks
            Dim strFile As String = GetOPBookmarksFile()

            System.IO.File.Copy(strFile, strFile & ".bms.bak", True)
            owrite = System.IO.File.CreateText(strFile & ".bms.tmp")

            'Dump the MasterOperaBookmarks in the global table (gltBookmarks) to an XBEL file
            'Didnt' have to do this, but it makes for an interesting conversion tool if nothing else
            If (gblnWriteXBELControlFile) Then     'if (gblnWriteXBELControlFile was one, write out the control file)
                ControlFile.Write(OPBookmarks, BrowserType.Opera)
            End If

            'Write the necessary Preamble comment;
            owrite.WriteLine(mobOPBrowser.BookmarksPageTitle)
            Dim strBMComment As String = "<!-- This file was automatically generated by PriveTro." & vbCrLf & _
            "     It will be read and overwritten." & vbCrLf & _
            "     DO NOT EDIT! -->"
            owrite.WriteLine(strBMComment)
            owrite.WriteLine(mobOPBrowser.BookmarksMetaTag)
            Dim i As Integer
            i = BookTree.tvPopup.GetNodeCount(False)        'Get the count of the Main Treeview Nodes only
            If i > 0 Then
                'Write the Bookmarks (master table) out from the menu node
                WriteAllMenuNodes(BookTree.tvPopup.Nodes, owrite)
            Else
                LogIT("Internal master Bookmark table is empty, Opera write failed", EventLogEntryType.Warning)
                owrite.Close()
                System.IO.File.Delete(strFile & ".bms.tmp")
                WriteFavorites = False
                Exit Function
            End If

            owrite.Close()

            ' Archive the file into the persisted baks
            System.IO.File.Copy(strFile & ".bms.tmp", strFile, True)
            ' Delete the temporary file
            System.IO.File.Delete(strFile & ".bms.tmp")
            garrIsBrowserCurrent(BrowserType.Opera) = True 'Set the appropriate synched state
            If AddStack IsNot Nothing Then AddStack.Clear()
            If DeleteStack IsNot Nothing Then DeleteStack.Clear()
            ' Success
            WriteFavorites = True
            Exit Function

        Catch objIOException As System.IO.IOException
            LogIT("OPBrowser.WriteFavorites - " & objIOException.ToString, EventLogEntryType.Warning)
            If owrite IsNot Nothing Then owrite.Close()
        Catch exc As Exception
            Throw exc
        Finally
        End Try
    End Function

    Friend Sub WriteAllMenuNodes(ByVal Nodes As TreeNodeCollection, ByVal oWrite As System.IO.StreamWriter)
        Try
            Dim tnNode As TreeNode
            For Each tnNode In Nodes
                'Only download those items that are in a Favorites container
                If tnNode.Nodes.Count > 0 AndAlso String.Compare(tnNode.Text, "Favorites") = 0 Then
                    WriteMenuNodes(tnNode.Nodes, oWrite)
                Else
                    Continue For
                End If
            Next
        Catch exc As Exception
            Throw exc
        End Try
    End Sub

    Friend Function WriteMenuNodes(ByVal Nodes As TreeNodeCollection, ByVal owrite As System.IO.StreamWriter) As Boolean
        Try
            Dim arrPath As System.Array
            Dim strDisplayPath As String
            Dim NSBookmark As BMSBookmark       'This branch
            Dim tnNode As TreeNode
            Dim OPFolderNode As OPFolder
            For Each tnNode In Nodes
                'I'm treating the treenodes tagged as BMSFolders as folders
                'Check to see if current node is a Folder/Bookmark and act accordingly
                If tnNode.Tag IsNot Nothing Then    'tagged as Bookmark
                    NSBookmark = CType(tnNode.Tag, BMSBookmark)
                    If NSBookmark.URL <> "" Then
                        arrPath = Split(tnNode.FullPath, "\")
                        'Added the following line due to requirement that the "Favorites" folder be a parent 
                        strDisplayPath = DeleteLeading((tnNode.FullPath.Remove(0, arrPath(0).length)), "\"c)
                        If InStr(strDisplayPath, "\") = 0 Then strDisplayPath = "\" & strDisplayPath 'Root bookmarks are keyed "\" & Name & URL
                        'Check to see if the bookmark was modified
                        If OPBookmarks.ContainsKey(strDisplayPath & NSBookmark.URL) Then
                            NSBookmark = CType(OPBookmarks(strDisplayPath & NSBookmark.URL), BMSBookmark)
                            'Write out the Write table to the OPBrowser
                            owrite.Write(Write.OpenURL())
                            If NSBookmark.ID <> "" Then
                                owrite.Write(Write.ID(NSBookmark.ID))
                            End If
                            If NSBookmark.Name <> "" Then
                                owrite.Write(Write.Name(NSBookmark.Name))
                            End If
                            If NSBookmark.URL <> "" Then
                                owrite.Write(Write.URL(NSBookmark.URL))
                            End If
                            If NSBookmark.SortPosition <> "" Then
                                owrite.Write(Write.Order(NSBookmark.SortPosition))
                            End If
                            If NSBookmark.LastModified <> "" Then
                                owrite.Write(Write.Created(NSBookmark.LastModified))
                            End If
                            If NSBookmark.OnPersonalBar <> "" Then
                                owrite.Write(Write.OnPersonalBar(NSBookmark.OnPersonalBar))
                            End If
                            If NSBookmark.PersonalBarPosition <> "" Then
                                owrite.Write(Write.PersonalBarPosition(NSBookmark.PersonalBarPosition))
                            End If
                            'this is required to make Opera parse the stuff in the lines
                            owrite.Write(vbCrLf)
                        Else
                            'if the bookmark has no changes just write it out
                            NSBookmark = CType(tnNode.Tag, BMSBookmark)
                            If NSBookmark IsNot Nothing Then
                                owrite.Write(Write.OpenURL())
                                If NSBookmark.ID <> "" Then
                                    owrite.Write(Write.ID(NSBookmark.ID))
                                End If
                                If NSBookmark.Name <> "" Then
                                    owrite.Write(Write.Name(NSBookmark.Name))
                                End If
                                If NSBookmark.URL <> "" Then
                                    owrite.Write(Write.URL(NSBookmark.URL))
                                End If
                                If NSBookmark.SortPosition <> "" Then
                                    owrite.Write(Write.Order(NSBookmark.SortPosition))
                                End If
                                If NSBookmark.LastModified <> "" Then
                                    owrite.Write(Write.Created(NSBookmark.LastModified))
                                End If
                                If NSBookmark.OnPersonalBar <> "" Then
                                    owrite.Write(Write.OnPersonalBar(NSBookmark.OnPersonalBar))
                                End If
                                If NSBookmark.PersonalBarPosition <> "" Then
                                    owrite.Write(Write.PersonalBarPosition(NSBookmark.PersonalBarPosition))
                                End If
                                'this is required to make Opera parse the stuff in the lines
                                owrite.Write(vbCrLf)
                            Else
                                LogIT("OPBrowser.WriteMenuNodes - Invalid TreeNode Tag", EventLogEntryType.Warning)
                            End If
                        End If
                    Else    'Tagged as a Folder or All Bookmarks root node
                        'Folders can apparently have bookmarks too
                        'BEGIN folder
                        owrite.Write(Write.OpenURL())   'Write out that this branch/folder begins
                        owrite.Write(tnNode.Text)       'Write the text of node out
                    End If
                Else    'Assume not tagged node is a Folder
                    owrite.Write(Write.OpenFolder())
                    arrPath = Split(tnNode.FullPath, "\")
                    strDisplayPath = DeleteLeading((tnNode.FullPath.Remove(0, arrPath(0).length)), "\"c)
                    'Check to see if the target folder container was modified
                    If OPBookmarksTree.ContainsKey(strDisplayPath) Then
                        OPFolderNode = CType(OPBookmarksTree(strDisplayPath), OPFolder)
                        'Write out the Write table to the OPBrowser
                        If OPFolderNode.ID <> "" Then
                            owrite.Write(Write.ID(OPFolderNode.ID))
                        End If
                        If OPFolderNode.Name <> "" Then
                            owrite.Write(Write.Name(OPFolderNode.Name))
                        End If
                        If OPFolderNode.Order <> "" Then
                            owrite.Write(Write.Order(OPFolderNode.Order))
                        End If
                        If OPFolderNode.Created <> "" Then
                            owrite.Write(Write.Created(OPFolderNode.Created))
                        End If
                        If OPFolderNode.TrashFolder <> "" Then
                            owrite.Write(Write.TrashFolder(OPFolderNode.TrashFolder))
                        End If
                        If OPFolderNode.OnPersonalBar <> "" Then
                            owrite.Write(Write.OnPersonalBar(OPFolderNode.OnPersonalBar))
                        End If
                        If OPFolderNode.PersonalBarPosition <> "" Then
                            owrite.Write(Write.PersonalBarPosition(OPFolderNode.PersonalBarPosition))
                        End If
                        'this is required to make Opera parse the stuff in the lines
                        owrite.Write(vbCrLf)
                    Else
                        'Write some necessary defaults to make Opera parse the "Folders" properly
                        owrite.Write(Write.Name(tnNode.Text))
                        owrite.Write(Write.Order("-1"))
                        owrite.Write(vbCrLf)
                    End If
                    WriteMenuNodes(tnNode.Nodes, owrite)
                End If
            Next
            owrite.Write(Write.CloseFolder())
        Catch exc As Exception
            Throw exc
        End Try
    End Function
#End Region

#Region "Private Functions"
    Private Sub ApplyBookmarkBank()
        Dim BMSBank As BMBank
        Dim objBookmark As BMSBookmark
        Dim oEnum As Stack
        Dim lngAddToken As Long
        Dim lngDeleteToken As Long
        Dim strKey As String
        oEnum = AddStack
        Try
            'Opera does not use closures for BMBank so this routine is pretty simple, I think...
            lngAddToken = 0
            lngDeleteToken = 0
            Do While (AddStack.Count > 0 Or DeleteStack.Count > 0)
                If AddStack.Count > 0 Then
                    BMSBank = (CType(AddStack.Peek, BMBank))
                    lngAddToken = CLng(BMSBank.Token)
                Else
                    BMSBank = Nothing
                    lngAddToken = 0
                End If
                If DeleteStack.Count > 0 Then
                    BMSBank = CType(DeleteStack.Peek, BMBank)
                    lngDeleteToken = CLng(BMSBank.Token)
                Else
                    BMSBank = Nothing
                    lngDeleteToken = 0
                End If
                If lngAddToken > lngDeleteToken Then
                    'Get the transaction Bookmark from the bank
                    BMSBank = (CType(AddStack.Peek, BMBank))
                    objBookmark = BMSBank.Bookmark
                    strKey = AddTrailing(objBookmark.Path, "\"c) & objBookmark.Name & objBookmark.URL
                    'Does it already exist?
                    If Not OPBookmarks.ContainsKey(strKey) Then
                        OPBookmarks.Add(strKey, objBookmark)
                    End If
                    If AddStack.Count > 0 Then AddStack.Pop()
                ElseIf lngAddToken < lngDeleteToken Then
                    'Get the transaction Bookmark from the bank
                    BMSBank = CType(DeleteStack.Peek, BMBank)
                    objBookmark = BMSBank.Bookmark
                    strKey = AddTrailing(objBookmark.Path, "\"c) & objBookmark.Name & objBookmark.URL
                    'Does it already exist?
                    If OPBookmarks.ContainsKey(strKey) Then
                        OPBookmarks.Remove(strKey)
                    End If
                    If DeleteStack.Count > 0 Then DeleteStack.Pop()
                ElseIf lngAddToken = lngDeleteToken And (lngAddToken <> 0 And lngDeleteToken <> 0) Then
                    BMSBank = CType(AddStack.Peek, BMBank)
                    objBookmark = BMSBank.Bookmark
                    strKey = AddTrailing(objBookmark.Path, "\"c) & objBookmark.Name & objBookmark.URL
                    'Does it already exist?
                    If Not OPBookmarks.ContainsKey(strKey) Then
                        OPBookmarks.Add(strKey, objBookmark)
                    End If
                    If AddStack.Count > 0 Then AddStack.Pop()
                    'Apply the deletes
                    BMSBank = CType(DeleteStack.Peek, BMBank)
                    objBookmark = BMSBank.Bookmark
                    strKey = AddTrailing(objBookmark.Path, "\"c) & objBookmark.Name & objBookmark.URL
                    'Does it already exist?
                    If OPBookmarks.ContainsKey(strKey) Then
                        OPBookmarks.Remove(strKey)
                    End If
                    If DeleteStack.Count > 0 Then DeleteStack.Pop()
                End If
            Loop
        Catch exc As Exception
            Throw exc
        End Try
    End Sub

#End Region

    Private Sub objOPWatcher_FileChanged(ByVal FullPath As String) Handles objOPWatcher.FileChanged
        If gblnAutoSyncSelected Then    ' only invoke AutoSync if the global var is true
            Dim NoMatch As Integer
            Dim OperaBookmarks As String = ""
            ' Get settings from registry
            OperaBookmarks = GetOPBookmarksFile()
            NoMatch = String.Compare(FullPath, OperaBookmarks)
            If NoMatch = 0 Then
                Select Case gintState
                    Case BrowserType.IE
                        'If is running Microsoft IE then skip it
                        'Do Nothing here
                    Case State.IDLE
                        'Determine if bookmark timer is already ticking (run PriveTro first)
                        'bookmark write is handled by timers
                        mobOPBrowser.StopWatch()
                        gintSyncTriggeredBy = BrowserType.Opera
                        gintState = State.SYNC
                End Select
                'Reconfigure Bookmark timer
                ConfigTimers()
            End If
        Else
            'Is not in AutoSync mode, present the notifyicon
            gstrStatus = My.Resources.Language.AutoSyncInManual
            mobNotifyIcon.Icon = GetEmbeddedIcon("PriveTro.SyncStale.ico")
            mobNotifyIcon.Text = My.Resources.Language.SynchronizationNeededDoubleClickToSynchronize
        End If
    End Sub

    Private Sub objOPWatcher_FileWatchError(ByVal ErrMsg As String) Handles objOPWatcher.FileWatchError
        'An error has occured with the Watcher so exit
        LogIT(ErrMsg, EventLogEntryType.Warning)
    End Sub
End Class
