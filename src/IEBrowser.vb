Option Explicit On 

Imports Microsoft.Win32
Imports System.IO
Imports PriveTro.modMain
Imports PriveTro.modTools

Public Class IEBrowser : Inherits BMSBrowser
    ''' <summary>
    ''' The value is a BMSBookmark, keyed by relative folder plus name plus URL, as built in
    ''' GetLinks.
    ''' </summary>
    Public IEBookmarks As Hashtable = New Hashtable

    Public WithEvents objIEWatcher As clsFSW = New clsFSW

    ''' <summary>
    ''' This is the favorites root. Methods append "\" before joining it with relative paths, so
    ''' "News" becomes "&lt;root&gt;\News".
    ''' </summary>
    Dim mstrPath As String = ""

#Region " Data Access Properties "
    Public ReadOnly Property Count() As Integer
        Get
            Return IEBookmarks.Count
        End Get
    End Property
    Friend ReadOnly Property Directory() As String
        Get
            Directory = GetIEFavoritesDir()
        End Get
    End Property

    Friend ReadOnly Property Bookmarks() As Hashtable
        Get
            Bookmarks = IEBookmarks
        End Get
    End Property

#End Region

#Region " Data Modification Methods "

    'Purpose - This function iterates thru the hash table of bookmarks and writes
    '          out a folder and link bookmark for each entry in the hashtable
    'input - none
    'output - returns true for success
    Friend Function WriteFavorites() As Boolean
        Dim objDictionaryEntry As DictionaryEntry
        Dim objCurBookmark As BMSBookmark
        Dim ex As Exception

        '---Write the IE bookmark hashtable to the IE control file
        gstrStatus = My.Resources.Language.WritingIEControlFile
        If gblnWriteXBELControlFile = True Then
            ControlFile.Write(IEBookmarks, BrowserType.IE)
        End If

        gstrStatus = My.Resources.Language.WritingIEBookmarks
        Try
            If mobBookmarks.Count > 0 Then

                For Each objDictionaryEntry In mobBookmarks
                    If Not objDictionaryEntry.Value Is Nothing Then
                        objCurBookmark = CType(objDictionaryEntry.Value, BMSBookmark)
                        ' Entries with an empty name are skipped. The result of each WriteFavorite
                        ' is not checked, so True means the loop finished, not that every shortcut
                        ' was written.
                        If objCurBookmark.Name <> "" Then
                            'write the bookmark found in base to the browser
                            WriteFavorite(objCurBookmark)
                        End If
                    End If
                Next
                WriteFavorites = True
            Else
                ' An empty master table is treated as a failure, and nothing is written to the
                ' favorites folder.
                LogIT(My.Resources.Language.InternalMasterBookmarkTableIsEmptyIEWriteFailed, EventLogEntryType.Warning)
                WriteFavorites = False
            End If
        Catch ex
            WriteFavorites = False
        End Try
    End Function

    ''' <summary>
    ''' Bookmark is typed Object, so Path, Name and URL are bound at run time. An object without
    ''' them throws, and Catch ex turns that into False.
    ''' </summary>
    Private Function WriteFavorite(ByVal Bookmark As Object) As Boolean
        Dim objSWR As StreamWriter
        Dim strNewBookmarkPath As String
        Dim rVal As Integer
        Dim strMsg As String
        Dim nex As NotSupportedException
        Dim ex As Exception
        Try

            If Right$(mstrPath, 1) <> "\" Then
                mstrPath = mstrPath & "\"
            End If
            Bookmark.Path = Replace(Bookmark.Path, "/", "\")
            strNewBookmarkPath = mstrPath + Bookmark.Path + "\" + Bookmark.Name + ".url"

            ' Both the folder and the full file path are checked. A ".." in either Path or Name
            ' could otherwise write outside the favorites folder.
            If Not IsInsideFavorites(CStr(mstrPath + Bookmark.Path)) Or Not IsInsideFavorites(strNewBookmarkPath) Then
                Return False
            End If

            ' File.CreateText needs the folder to exist already. It overwrites an existing
            ' shortcut of the same name.
            If Not System.IO.Directory.Exists(mstrPath + Bookmark.Path) Then
                System.IO.Directory.CreateDirectory(mstrPath + Bookmark.Path)
            End If
            objSWR = File.CreateText(strNewBookmarkPath)
            objSWR.WriteLine("[InternetShortcut]")
            objSWR.WriteLine("URL=" & Bookmark.URL)
            objSWR.Close()
            Return True
        Catch nex
            'this error catches files that contain illegal characters

            If String.Compare(CType(GetRegistryKey("IllegalIECharacterWarning"), String), "Notify") = 0 Then
                strMsg = "This bookmark contains a non-supported character in it's name." & vbCrLf & vbCrLf
                strMsg += """"c + Bookmark.path + "\" + Bookmark.name + """"c + vbCrLf + vbCrLf
                strMsg += "Internet Explorer favorites cannot contain the following characters:  ""\/:?""<>|""" & vbCrLf
                strMsg += "Please modify the bookmark in the browser that it was originally bookmarked in to allow full synchronization." & vbCrLf
                strMsg += "This bookmark cannot not be added to Internet Explorer until the illegal character(s)have been modified" & vbCrLf & vbCrLf
                strMsg += "Would you like to be notified of this error in the future?"
                rVal = MsgBox(strMsg, MsgBoxStyle.Critical Or MsgBoxStyle.YesNo Or MsgBoxStyle.Question, "PriveTro Warning!")
                If rVal = MsgBoxResult.No Then
                    SetRegistryKey("IllegalIECharacterWarning", "Ignore")
                End If
                LogIT(nex.Message, EventLogEntryType.Information)
            End If
        Catch ex
            Return False
        End Try
    End Function
    'Purpose - Same as WriteFavorites but doesn't clear any existing bookmarks
    'this Function is used when adding bookmarks back after a dirty sync
    'input - none
    'output - returns true for success
    Friend Function AddFavorites() As Boolean
        Dim objDictionaryEntry As DictionaryEntry
        Dim ex As Exception

        '---Write the IE bookmark hashtable to the IE control file
        gstrStatus = My.Resources.Language.WritingIEControlFile
        If gblnWriteXBELControlFile = True Then
            ControlFile.Write(IEBookmarks, BrowserType.IE)
        End If

        gstrStatus = My.Resources.Language.WritingIEBookmarks
        Try
            If mobBookmarks.Count > 0 Then

                For Each objDictionaryEntry In mobBookmarks
                    'write the bookmark found in base to the browser
                    If Not (objDictionaryEntry.Value Is Nothing) Then
                        AddFavorite(objDictionaryEntry.Value)
                    End If
                Next
                AddFavorites = True
            Else
                LogIT(My.Resources.Language.InternalMasterBookmarkTableIsEmptyIEWriteFailed, EventLogEntryType.Warning)
                AddFavorites = False
            End If
        Catch ex
            AddFavorites = False
        End Try
    End Function

    'purpose:  To add a single bookmark to a browser
    'parameters: Bookmark - bookmark object
    '                Name - name of bookmark
    '                URL - bookmark's url
    'returns:  True/False, depending on success
    Public Function AddFavorite(ByVal Bookmark As Object) As Boolean
        Dim objSWR As StreamWriter
        Dim strNewBookmark As String
        Dim rVal As Integer
        Dim strMsg As String
        Dim exWrite As Exception
        Dim nex As NotSupportedException
        Dim ex As Exception
        Try
            If Bookmark Is Nothing Then Return False
            If Bookmark.Path IsNot Nothing Then
                strNewBookmark = AddTrailing(mstrPath, "\"c) & AddTrailing(Bookmark.Path, "\"c) & Bookmark.Name.ToString & ".url"

                If Not IsInsideFavorites(AddTrailing(mstrPath, "\"c) & Bookmark.Path.ToString) Then
                    Return False
                End If

                If Not System.IO.Directory.Exists(AddTrailing(mstrPath, "\"c) & Bookmark.Path.ToString) Then
                    System.IO.Directory.CreateDirectory(AddTrailing(mstrPath, "\"c) & Bookmark.Path.ToString)
                End If
            Else
                Return False
            End If

            ' Unlike WriteFavorite, an existing shortcut is never overwritten, so favorites
            ' already on disk are left as they are after a dirty sync.
            If Not File.Exists(strNewBookmark) And Bookmark.Name <> "" Then
                If Not Synchronizer.ContainsIllegalCharacter(CType(Bookmark.Name, String)) Then
                    Try
                        ' The folder was checked above. This checks the full file path, since the
                        ' name can also contain "..".
                        If IsInsideFavorites(strNewBookmark) Then
                            objSWR = File.CreateText(strNewBookmark)
                            objSWR.WriteLine("[InternetShortcut]")
                            objSWR.WriteLine("URL=" & Bookmark.URL.ToString)
                            objSWR.Close()
                        End If
                    Catch exWrite
                    End Try
                ElseIf String.Compare(CType(GetRegistryKey("IllegalIECharacterWarning"), String), "Notify") = 0 Then
                    strMsg = My.Resources.Language.ThisBookmarkContainsNonSupportedChar & vbCrLf & vbCrLf
                    strMsg += """" & Bookmark.path.ToString & "\" & Bookmark.name.ToString & """" & vbCrLf & vbCrLf
                    strMsg += My.Resources.Language.IEFavoritesCannotContain + "  ""\/:?""<>|""" + vbCrLf
                    strMsg += My.Resources.Language.PleaseModifyTheBookmark + vbCrLf
                    strMsg += My.Resources.Language.ThisBookmarkCannotBeAdded + vbCrLf + vbCrLf
                    strMsg += My.Resources.Language.WouldYouLikeToBeNotified
                    ' The flags do not overlap, so the sum equals Or: 16 + 4 + 32 = 52, the same
                    ' style as in WriteFavorite.
                    rVal = MsgBox(strMsg, CType(MsgBoxStyle.Critical + MsgBoxStyle.YesNo + MsgBoxStyle.Question, MsgBoxStyle), My.Resources.Language.PriveTroWarning)
                    If rVal = MsgBoxResult.No Then
                        SetRegistryKey("IllegalIECharacterWarning", "Ignore")
                    End If
                End If
            End If
            ' True is returned even when writing the shortcut failed, because exWrite is swallowed
            ' above.
            Return True
        Catch nex
            LogIT(nex.Message, EventLogEntryType.Information)
        Catch ex
            Return False
        End Try
    End Function

#End Region

#Region " Browser Property Methods "
    'purpose:  To return in hastable of base bookmarks for the
    '                RAM based current working set location
    'parameters: none
    'returns:  hashtable of bookmarks
    Friend Function BookmarkSet() As Hashtable
        BookmarkSet = IEBookmarks
    End Function

    'purpose:  To determines if the browser is installed on the machine
    'parameters: none
    'returns:  True/False, depending on success
    Friend Function Exists() As Boolean
        Exists = False
    End Function

    'purpose:  To return the file path to the bookmarks
    'parameters: none
    'returns:  None for none existent or the path to the bookmarks
    Friend Function BookmarksFilePath() As String
        BookmarksFilePath = GetIEFavoritesDir
    End Function

    'purpose:  To load in all bookmarks of a particular user into the
    '                a RAM based working set
    'parameters: none
    'returns:  None
    '
    Public Sub LoadFavorites()
        Dim objDirectory As DirectoryInfo
        Dim strParentDirectory As String = ""
        Dim objCurrentDirectory As DirectoryInfo
        Dim arryDirectories() As DirectoryInfo
        Dim arryFiles() As FileInfo
        Dim ex As Exception

        If mstrPath Is Nothing Then
            Call GetIEFavoritesDir()
        End If

        'Start at the top 
        Try
            objCurrentDirectory = New DirectoryInfo(mstrPath)
            arryDirectories = objCurrentDirectory.GetDirectories()
            arryFiles = objCurrentDirectory.GetFiles()
            gstrStatus = My.Resources.Language.LoadingIEFavorites
            ' The table is cleared only after the root folder has been listed. If listing the root
            ' throws, the previous bookmark set stays in place.
            IEBookmarks.Clear()


            'Start at the top and recurse thru to the bottom directory 
            For Each objDirectory In arryDirectories
                If (objDirectory.Attributes And FileAttributes.Hidden) <> FileAttributes.Hidden Then
                    gstrStatus = My.Resources.Language.ReadingDirectory & " - " & objDirectory.Name

                    strParentDirectory = objDirectory.Name

                    ' GetDirectories recurses into every descendant and loads its links. GetLinks
                    ' on the top-level folder then adds that folder's own links. The root's links
                    ' are added last by GetLinks("").
                    If GetDirectories(strParentDirectory) Then
                        If IEBookmarks.ContainsKey(strParentDirectory) = True Then
                            'do nothing for now
                        Else
                            'do nothing for now
                        End If
                    End If

                Else
                    LogIT(objDirectory.Name & " " & My.Resources.Language.IsAHiddenDirectory, EventLogEntryType.Information)
                End If
                If Not strParentDirectory Is Nothing Then
                    'add the bookmarks in this directory
                    GetLinks(strParentDirectory)
                End If

            Next

            If Right$(mstrPath, 1) <> "\" Then
                mstrPath = mstrPath & "\"
            End If

            GetLinks("")
        Catch ex
        End Try
    End Sub

    'purpose:  To read the URL from an internet shortcut file
    'parameters: path - path of the shortcut below the favorites directory
    'returns:  the URL, or an empty string
    Private Function GetURL(ByVal path As String) As String
        Dim reader As StreamReader 'for reading bookmarks file
        Dim Line As String 'current line of file being read in
        Dim strURL As String = ""

        If Right$(mstrPath, 1) <> "\" Then
            mstrPath = mstrPath & "\"
        End If
        reader = File.OpenText(mstrPath & path)
        ' The reader is opened before Try, so an exception from OpenText reaches the caller. The
        ' last "URL=" line wins. The prefix match is case-sensitive, and a file without one gives
        ' "".
        Try
            While reader.Peek <> -1
                Line = reader.ReadLine
                If Left$(Line, 4) = "URL=" Then
                    strURL = Right(Line, Len(Line) - 4)
                End If
            End While

            reader.Close()
            GetURL = strURL
        Catch e As System.IO.FileNotFoundException
            reader.Close()
            strURL = ""
            GetURL = strURL
        End Try
    End Function


#End Region

#Region " Other "


#End Region

#Region " Interface Implementations "


#End Region

#Region " Event Handlers "
    Private Function GetDirectories(ByVal path As String) As Boolean
        Dim objDirectory As DirectoryInfo
        Dim objCurDirectory As DirectoryInfo
        Dim arrDirectories() As DirectoryInfo
        Dim arrFiles() As FileInfo
        Dim strSubDirName As String
        Dim ua As UnauthorizedAccessException
        Dim ex As Exception

        gstrStatus = My.Resources.Language.LoadingIEFavorites

        If Right$(mstrPath, 1) <> "\" Then
            mstrPath = mstrPath & "\"
        End If

        objDirectory = New DirectoryInfo(mstrPath & path)
        Try
            arrDirectories = objDirectory.GetDirectories()
            arrFiles = objDirectory.GetFiles()
            For Each objCurDirectory In arrDirectories
                If (objCurDirectory.Attributes And FileAttributes.Hidden) <> FileAttributes.Hidden Then
                    strSubDirName = objCurDirectory.Name

                    'recurse to this directory
                    If Right$(path, 1) <> "\" Then
                        path = path & "\"
                    End If

                    ' A "\" is appended first, so "News" plus "Tech" recurses into "News\Tech".
                    GetDirectories(path & strSubDirName)

                    If Not IEBookmarks.ContainsKey(path & strSubDirName) Then
                    Else
                        MsgBox("Duplicate Hash Key", MsgBoxStyle.Critical, "Critical Error")
                    End If
                    If strSubDirName Is Nothing Then
                    Else
                        GetLinks(path & strSubDirName)
                    End If
                Else
                    LogIT(objCurDirectory.Name & " " & My.Resources.Language.IsAHiddenDirectory, EventLogEntryType.Information)
                End If
            Next
            Return True

        Catch ua
            gstrStatus = ua.Message
        Catch ex
            Return False
        End Try
    End Function


    Private Function GetLinks(ByVal path As String) As Boolean
        Dim objDirectory As DirectoryInfo
        Dim objFile As FileInfo
        Dim arrDirectories() As DirectoryInfo
        Dim arrFiles() As FileInfo
        Dim Line As String 'current line being read in
        Dim strURL As String = ""  'URL of the current shortcut

        If Right$(mstrPath, 1) <> "\" Then
            mstrPath = mstrPath & "\"
        End If

        objDirectory = New DirectoryInfo(mstrPath & path)
        Try
            arrDirectories = objDirectory.GetDirectories()
            arrFiles = objDirectory.GetFiles()
            For Each objFile In arrFiles
                If (objFile.Attributes And FileAttributes.Hidden) <> FileAttributes.Hidden Then
                    ' Only this exact lower-case name is skipped. Other non-hidden files are read,
                    ' but only names ending in ".URL", in any case, become bookmarks.
                    If objFile.Name = "desktop.ini" Then
                    Else
                        Line = Left(objFile.Name, Len(objFile.Name) - 4)

                        If Right$(path, 1) <> "\" Then
                            path = path & "\"
                        End If

                        strURL = GetURL(path & objFile.Name)
                        If strURL Is Nothing Then
                            strURL = ""
                            LogIT("The internet shortcut at: " & mstrPath & path & objFile.Name & " contains a blank url.  Please restore this internet shortcut.", EventLogEntryType.Information)
                        End If
                        If IEBookmarks.ContainsKey(path & objFile.Name) = False Then
                            Dim objLink As BMSBookmark = New BMSBookmark
                            Dim strPath As String = ""
                            If UCase(Right(objFile.Name, 4)) = ".URL" Then
                                objLink.Name = Left$(objFile.Name, objFile.Name.Length - 4)
                                objLink.URL = strURL
                                If (Right$(path, 1) = "\") Then
                                    ' Trim strips leading and trailing separators, so "News\Tech\"
                                    ' becomes "News\Tech". The root path "\" trims to "" and is
                                    ' stored as "\".
                                    strPath = path.Trim("\"c)
                                End If
                                If strPath = "" Then
                                    strPath = "\"
                                End If
                                objLink.Path = strPath
                                objLink.Created = objFile.CreationTime
                                objLink.Accessed = objFile.LastAccessTime
                                objLink.Modified = objFile.LastWriteTime
                                If Not IEBookmarks.ContainsKey(path & objLink.Name & strURL) Then
                                    IEBookmarks.Add(path & objLink.Name & strURL, objLink)
                                End If
                            End If
                        End If
                    End If
                Else
                    LogIT(objFile.FullName & " " & My.Resources.Language.IsAHiddenFile, EventLogEntryType.Information)
                End If
            Next

        Catch dnf As DirectoryNotFoundException
            'might happen in sandboxies where path not created
            LogIT(dnf.Message, EventLogEntryType.Information)
        Catch ua As UnauthorizedAccessException
            LogIT(ua.Message, EventLogEntryType.Information)
        Catch ex As Exception
            ' Any other exception ends the scan of this folder, and the shortcuts not yet read
            ' from it are not loaded.
            Return False
        End Try
    End Function
#End Region

#Region " IEWatch Methods "
    Friend Function StartWatch() As Boolean
        Try
            objIEWatcher.StartWatch()
            Return True
        Catch ex As Exception
            'can be set to return special error code to allow for optional
            'error notifications at some future point
        End Try
    End Function

    Friend Function StopWatch() As Boolean
        Try
            objIEWatcher.StopWatch()
            Return True
        Catch ex As Exception
            'can be set to return special error code to allow for optional
            'error notifications at some future point
        End Try
    End Function

    Friend Function CreateWatch() As Boolean
        ' If IE sync is off, the path is "", Directory.Exists returns False, and no watch is
        ' configured.
        If System.IO.Directory.Exists(GetIEFavoritesDir()) Then
            objIEWatcher.FolderToMonitor = GetIEFavoritesDir()
            objIEWatcher.IncludeSubfolders = True
            ' The watcher is configured but left stopped until StartWatch is called.
            objIEWatcher.StopWatch()
            Return True
        Else
            'directory to watch must exist
            Return False
        End If
    End Function

    Friend Function DestroyWatch() As Boolean
        Try
            If Not (objIEWatcher Is Nothing) Then
                ' Clearing the WithEvents field detaches the handlers. A later StartWatch or
                ' StopWatch then fails and returns False.
                objIEWatcher = Nothing
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            Throw ex
        End Try
    End Function
#End Region

#Region " Private Methods"
    'purpose:  To determine whether a path lies within the favorites directory
    'parameters: strTarget - file or directory path
    'returns:  True/False
    Private Function IsInsideFavorites(ByVal strTarget As String) As Boolean
        Dim strBase As String = mstrPath
        If Right$(strBase, 1) <> "\" Then
            strBase = strBase & "\"
        End If
        strBase = System.IO.Path.GetFullPath(strBase)
        If Right$(strBase, 1) <> "\" Then
            strBase = strBase & "\"
        End If
        Dim strFull As String = System.IO.Path.GetFullPath(strTarget)
        If Right$(strFull, 1) <> "\" Then
            strFull = strFull & "\"
        End If
        Return strFull.StartsWith(strBase, StringComparison.OrdinalIgnoreCase)
    End Function

    'purpose:  To get the path for the users IE favorites directory
    'parameters: none
    'returns:  string containing the path, if any
    Private Function GetIEFavoritesDir() As String
        ' The comparison is exact and case-sensitive, so any value other than "True" returns ""
        ' and leaves mstrPath unchanged. The Directory property, CreateWatch and TriggerSync all
        ' refresh mstrPath through this call.
        If String.Compare(CStr(GetRegistryKey("SyncIE")), "True") = 0 Then
            mstrPath = System.Environment.GetFolderPath(Environment.SpecialFolder.Favorites)
            Return mstrPath
        Else
            Return ""
        End If
    End Function
#End Region

    Public Function FlushIEFavorites() As Boolean
        Dim oDirInfo As System.IO.DirectoryInfo
        Dim oFileInfo As System.IO.FileInfo
        If mstrPath Is Nothing Then
            Call GetIEFavoritesDir()
        End If

        Try
            Dim Dir As DirectoryInfo
            Dim Dirs() As DirectoryInfo
            Dim Files() As FileInfo
            Dim ex As Exception
            Try
                Dir = New DirectoryInfo(mstrPath)
                Dirs = Dir.GetDirectories
                Files = Dir.GetFiles
                gstrStatus = My.Resources.Language.FlushingIEBookmarks
                For Each oDirInfo In Dirs
                    ' Each top-level folder is removed with its whole subtree. The results of
                    ' DeleteDirectory and DeleteFile are not checked, so True means the listing
                    ' succeeded.
                    DeleteDirectory(oDirInfo, True)
                Next
                For Each oFileInfo In Files
                    DeleteFile(oFileInfo)
                Next
                Return True
            Catch ex
                Return False
            End Try
        Finally
            oDirInfo = Nothing
            oFileInfo = Nothing
        End Try
    End Function

    Public Function FlushFavorites() As Boolean
        Dim objScanDirectory As ScanDirectory

        If mstrPath Is Nothing Then
            Call GetIEFavoritesDir()
        End If
        ' This deletes every lower-case ".url" shortcut whose key is not in the master table, then
        ' removes the folders left empty.
        objScanDirectory = New ScanDirectory
        objScanDirectory.WalkDirectory(mstrPath)
    End Function


    Private Function DeleteFile(ByVal fri As FileInfo) As Boolean
        Try
            ' A file that is already gone counts as success. Other exceptions return False.
            If fri.Exists Then
                fri.Delete()
            End If
            Return True
        Catch uae As UnauthorizedAccessException
            Return True 'ignored PriveTro cannot delete the link because it is read-only and
            'read-only links may be important to the owner.  Thus these links are not disturbed
        Catch ex As Exception
        End Try
    End Function

    Private Function DeleteDirectory(ByVal dri As DirectoryInfo, Optional ByVal Recursive As Boolean = False) As Boolean
        Try
            If dri.Exists Then
                dri.Delete(Recursive)
            End If
            Return True
        Catch uae As UnauthorizedAccessException
            Return True 'ignored PriveTro cannot delete the link because it is read-only and
            'read-only links may be important to the owner.  Thus these links are not disturbed
        Catch ex As Exception
        End Try
    End Function

    Private Sub objIEWatcher_FileChanged(ByVal FullPath As String) Handles objIEWatcher.FileChanged
        'Unused because file change does not triggera a change during a PriveTro
        'The possibility always exists that a user would change the read only am attribut of a
        'folder and change a security setting to modify it.  Not something that
        'should need to be tracked for PriveTro purposes.

    End Sub

    Friend Sub TriggerSync()
        ' This calls the handler directly, so a sync can start without any file event. The call
        ' also refreshes mstrPath.
        objIEWatcher_FileCreated(GetIEFavoritesDir())
    End Sub

    'Because a file copy triggers the filecreated event a file copy operation is used to
    'create a filechange event that is raised to trigger synchronization.
    Private Sub objIEWatcher_FileCreated(ByVal FullPath As String) Handles objIEWatcher.FileCreated
        If gblnAutoSyncSelected Then
            ' The state changes only while the watch is running. Events that arrive after the
            ' state has moved on do not queue another sync, but they still reconfigure the timers.
            Select Case gintState
                Case State.IDLE
                    ' The watch is stopped before the state changes, so the favorites written
                    ' during the sync do not raise these events again.
                    mobIEBrowser.StopWatch()
                    gintSyncTriggeredBy = BrowserType.IE
                    gintState = State.SYNC
            End Select
            ConfigTimers()
        Else
            ' In manual mode a change only marks the tray icon stale, and the user starts the
            ' sync.
            gstrStatus = My.Resources.Language.AutoSyncInManual
            mobNotifyIcon.Icon = GetEmbeddedIcon("PriveTro.SyncStale.ico")
            mobNotifyIcon.Text = My.Resources.Language.SyncStaleDoubleClickToSynchronize
        End If
    End Sub


    Private Sub objIEWatcher_FileDeleted(ByVal FilePath As String) Handles objIEWatcher.FileDeleted
        If gblnAutoSyncSelected Then
            Select Case gintState
                Case State.IDLE
                    mobIEBrowser.StopWatch()
                    gintSyncTriggeredBy = BrowserType.IE
                    gintState = State.SYNC
            End Select
            ConfigTimers()
        Else
            gstrStatus = My.Resources.Language.AutoSyncInManual
            mobNotifyIcon.Icon = GetEmbeddedIcon("PriveTro.SyncStale.ico")
            mobNotifyIcon.Text = My.Resources.Language.SyncStaleDoubleClickToSynchronize
        End If
    End Sub


    Private Sub objIEWatcher_FileRenamed(ByVal OldFileName As String, ByVal newFileName As String) Handles objIEWatcher.FileRenamed
        If gblnAutoSyncSelected Then
            Select Case gintState
                Case State.IDLE
                    mobIEBrowser.StopWatch()
                    gintSyncTriggeredBy = BrowserType.IE
                    gintState = State.SYNC
            End Select
            ConfigTimers()
        Else
            gstrStatus = My.Resources.Language.AutoSyncInManual
            mobNotifyIcon.Icon = GetEmbeddedIcon("PriveTro.SyncStale.ico")
            mobNotifyIcon.Text = My.Resources.Language.SyncStaleDoubleClickToSynchronize
        End If
    End Sub


    Private Sub objIEWatcher_FileWatchError(ByVal ErrMsg As String) Handles objIEWatcher.FileWatchError
        ' Messages starting with this exact text are not logged. Every other watcher error is
        ' logged as a warning.
        If ErrMsg.StartsWith("Too many changes at once in directory") Then
            'the user will still be notified when we sync
            'only singular watch errors will be reported by
            'privetro because they are likely caused by filenames
        Else
            LogIT(ErrMsg, EventLogEntryType.Warning)
        End If
    End Sub

    ''' <summary>
    ''' This walks the favorites tree, deleting shortcuts that are missing from the master table and
    ''' then any folders left empty.
    ''' </summary>
    Public Class ScanDirectory

        Public Sub WalkDirectory(ByVal directory As String)
            Dim di As DirectoryInfo

            ' Get a DirectoryInfo from the string passed in.
            di = New DirectoryInfo(directory)

            ' Call the recursive version
            WalkDirectory(di)
        End Sub

        Private Sub WalkDirectory(ByVal di As DirectoryInfo)
            Dim subdir As DirectoryInfo
            Dim fi As FileInfo
            Dim Files() As FileInfo
            Dim Dirs() As DirectoryInfo
            Dim reader As StreamReader
            Dim Line As String
            Dim strKey As String = ""
            Dim strName As String = ""
            Dim strURL As String = ""
            Dim strPath As String = ""
            ' The root is taken from the system favorites folder, not from the IEBrowser path or
            ' the SyncIE setting. Keys are only meaningful for folders below it.
            Dim strFolder As String = Environment.GetFolderPath(Environment.SpecialFolder.Favorites)
            Try
                ' For each file in the current dir, check to see if it's in the hash table.
                ' If it's not, delete it.
                Files = di.GetFiles()
                Dirs = di.GetDirectories()

                For Each fi In Files
                    ' Only names ending in lower-case ".url" are examined. Other files, including
                    ' ".URL", are never deleted by this walk.
                    If fi.Name.EndsWith(".url") Then
                        ' open the file and get it's url 
                        strURL = ""
                        reader = File.OpenText(fi.FullName)
                        While reader.Peek <> -1
                            Line = reader.ReadLine
                            If Left$(Line, 4) = "URL=" Then
                                strURL = Right$(Line, Len(Line) - 4)
                            End If
                        End While
                        reader.Close()

                        'construct the URL key
                        strName = fi.Name.Substring(0, fi.Name.Length - (fi.Extension.Length))
                        ' Mid skips the root folder's length and drops the file name, leaving the
                        ' relative folder with its separators. For example, "C:\F\News\Site.url"
                        ' under "C:\F" gives "\News\", and a file in the root gives "\".
                        strPath = DeleteLeading(Mid(fi.FullName, strFolder.Length + 1, _
                            fi.FullName.Length - fi.Name.Length - strFolder.Length), "\"c)
                        strKey = DeleteTrailing(strPath, "\"c) & AddLeading(strName, "\"c) & strURL

                        If Not mobBookmarks.ContainsKey(strKey) Then
                            fi.Delete()
                        End If
                    End If
                Next fi

                ' Each subfolder is walked before its contents are listed again, so a folder
                ' emptied by the walk is removed in the same pass. Delete() without recursion only
                ' removes an empty folder. Reassigning Files and Dirs here does not change the
                ' loop, which keeps enumerating the array it started with.
                For Each subdir In Dirs
                    WalkDirectory(subdir)
                    Files = subdir.GetFiles()
                    Dirs = subdir.GetDirectories()
                    If (Files.Length = 0) And (Dirs.Length = 0) Then
                        subdir.Delete()
                    End If
                Next subdir
            Catch uae As UnauthorizedAccessException
            Catch ex As Exception

            End Try
        End Sub
    End Class
End Class
