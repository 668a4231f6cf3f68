Option Strict On
Option Explicit On 

Imports System.IO
Imports System.Xml
Imports System.Text.RegularExpressions

''' <summary>
''' Object contains all the methods used for Synchronization
''' </summary>
Public Class BMSSynchronizer

#Region "Constants"
    ''' <summary>
    ''' Set by ReplaceIllegalCharacters when a name is rewritten. ApplyDifferences clears it on entry and raises
    ''' ShowNotice once if it was set.
    ''' </summary>
    Private mBookmarkModified As Boolean 'Bookmark Modified during Sync

#End Region

#Region "Events"
    'Event propagating log/info text to main screen
    Friend Event ShowNotice(ByVal Message As String)
#End Region


#Region "Merge Bookmark Sets"

    'MergeIEBookmarks
    'Comment:	Parses the mobIEBrowser.Bookmarks property (Hashtable) and
    '           merges that set into the mobBookmarks property (Hashtable).
    'Input:		None
    'Output:	Boolean
    Friend Function MergeIEBookmarks() As Boolean
        ' IE values are stored as they are, while the other browsers' values are copied into new
        ' BMSBookmark objects. A key already in mobBookmarks keeps its existing entry, so the
        ' first browser merged wins; BuildMasterBookmarkSet merges IE first.
        Dim objBookmarkInstance As DictionaryEntry

        Try
            'Parse IE Bookmarks, add them to mobBookmarks
            For Each objBookmarkInstance In mobIEBrowser.Bookmarks
                'Folder Bookmarks & Separator Bookmarks has an empty URL
                If Not mobBookmarks.ContainsKey(objBookmarkInstance.Key) Then
                    mobBookmarks.Add(objBookmarkInstance.Key, objBookmarkInstance.Value)
                End If
            Next

        Catch e As Exception
            Throw e
        End Try
    End Function

    'MergeFirefoxBookmarks
    'Comment:	Parses the mobFFBrowser.Bookmarks property (Hashtable) and
    '           merges that set into the mobBookmarks property (Hashtable).
    'Input:		None
    'Output:	Boolean
    Friend Function MergeFirefoxBookmarks() As Boolean
        Dim objBookmarkInstance As DictionaryEntry
        Dim objFirefoxBookmark As FFBookmark
        Dim objBMSBookmark As BMSBookmark

        Try
            'Parse Firefox Bookmarks, add them to mobBookmarks
            For Each objBookmarkInstance In mobFFBrowser.Bookmarks
                'Folder Bookmarks & Separator Bookmarks has an empty URL
                If Not mobBookmarks.ContainsKey(objBookmarkInstance.Key) Then
                    objBMSBookmark = New BMSBookmark
                    objFirefoxBookmark = New FFBookmark
                    ' Each value must be an FFBookmark, or CType throws InvalidCastException.
                    objFirefoxBookmark = CType(objBookmarkInstance.Value, FFBookmark)
                    objBMSBookmark.Comment = objFirefoxBookmark.Comment
                    objBMSBookmark.Created = objFirefoxBookmark.Created
                    objBMSBookmark.Icon = objFirefoxBookmark.Icon
                    objBMSBookmark.ID = objFirefoxBookmark.ID
                    objBMSBookmark.Image = objFirefoxBookmark.Image
                    objBMSBookmark.IsPersonalFolder = objFirefoxBookmark.IsPersonalFolder
                    objBMSBookmark.LastVisit = objFirefoxBookmark.LastVisit
                    objBMSBookmark.Name = objFirefoxBookmark.Name
                    objBMSBookmark.Path = objFirefoxBookmark.Path
                    objBMSBookmark.URL = objFirefoxBookmark.URL
                    objBMSBookmark.SortPosition = objFirefoxBookmark.SortPosition
                    ' Accessed, Created and Modified all end up as the merge time, so the
                    ' browser's own timestamps are not carried over. LastVisit is kept.
                    objBMSBookmark.Accessed = Now
                    objBMSBookmark.Created = Now
                    objBMSBookmark.Modified = Now
                    mobBookmarks.Add(objBookmarkInstance.Key, objBMSBookmark)
                End If
            Next

        Catch e As Exception
            Throw e
        End Try
    End Function

    'MergeNetscapeBookmarks
    'Comment:	Parses the mobNSBrowser.Bookmarks property (Hashtable) and
    '           merges that set into the mobBookmarks property (Hashtable).
    'Input:		None
    'Output:	Boolean
    Friend Function MergeNetscapeBookmarks() As Boolean
        ' Same conversion as MergeFirefoxBookmarks, from NSBookmark values.
        Dim objBookmarkInstance As DictionaryEntry
        Dim objNetscapeBookmark As NSBookmark
        Dim objBMSBookmark As BMSBookmark

        Try
            'Parse Netscape Bookmarks, add them to mobBookmarks
            For Each objBookmarkInstance In mobNSBrowser.Bookmarks
                'Folder Bookmarks & Separator Bookmarks has an empty URL
                If Not mobBookmarks.ContainsKey(objBookmarkInstance.Key) Then
                    objBMSBookmark = New BMSBookmark
                    objNetscapeBookmark = New NSBookmark
                    objNetscapeBookmark = CType(objBookmarkInstance.Value, NSBookmark)
                    objBMSBookmark.Comment = objNetscapeBookmark.Comment
                    objBMSBookmark.Created = objNetscapeBookmark.Created
                    objBMSBookmark.Icon = objNetscapeBookmark.Icon
                    objBMSBookmark.ID = objNetscapeBookmark.ID
                    objBMSBookmark.Image = objNetscapeBookmark.Image
                    objBMSBookmark.IsPersonalFolder = objNetscapeBookmark.IsPersonalFolder
                    objBMSBookmark.LastVisit = objNetscapeBookmark.LastVisit
                    objBMSBookmark.Name = objNetscapeBookmark.Name
                    objBMSBookmark.Path = objNetscapeBookmark.Path
                    objBMSBookmark.URL = objNetscapeBookmark.URL
                    objBMSBookmark.SortPosition = objNetscapeBookmark.SortPosition
                    objBMSBookmark.Accessed = Now
                    objBMSBookmark.Created = Now
                    objBMSBookmark.Modified = Now
                    mobBookmarks.Add(objBookmarkInstance.Key, objBMSBookmark)
                End If
            Next

        Catch e As Exception
            Throw e
        End Try
    End Function

    'MergeMozillaBookmarks
    'Comment:	Parses the mobMZBrowser.Bookmarks property (Hashtable) and
    '           merges that set into the mobBookmarks property (Hashtable).
    'Input:		None
    'Output:	Boolean
    Friend Function MergeMozillaBookmarks() As Boolean
        ' Same conversion as MergeFirefoxBookmarks, from MZBookmark values.
        Dim objBookmarkInstance As DictionaryEntry
        Dim objMozillaBookmark As MZBookmark
        Dim objBMSBookmark As BMSBookmark

        Try
            'Parse Mozilla Bookmarks, add them to mobBookmarks
            For Each objBookmarkInstance In mobMZBrowser.Bookmarks
                'Folder Bookmarks & Separator Bookmarks has an empty URL
                If Not mobBookmarks.ContainsKey(objBookmarkInstance.Key) Then
                    objBMSBookmark = New BMSBookmark
                    objMozillaBookmark = New MZBookmark
                    objMozillaBookmark = CType(objBookmarkInstance.Value, MZBookmark)
                    objBMSBookmark.Comment = objMozillaBookmark.Comment
                    objBMSBookmark.Created = objMozillaBookmark.Created
                    objBMSBookmark.Icon = objMozillaBookmark.Icon
                    objBMSBookmark.ID = objMozillaBookmark.ID
                    objBMSBookmark.Image = objMozillaBookmark.Image
                    objBMSBookmark.IsPersonalFolder = objMozillaBookmark.IsPersonalFolder
                    objBMSBookmark.LastVisit = objMozillaBookmark.LastVisit
                    objBMSBookmark.Name = objMozillaBookmark.Name
                    objBMSBookmark.Path = objMozillaBookmark.Path
                    objBMSBookmark.URL = objMozillaBookmark.URL
                    objBMSBookmark.SortPosition = objMozillaBookmark.SortPosition
                    objBMSBookmark.Accessed = Now
                    objBMSBookmark.Created = Now
                    objBMSBookmark.Modified = Now
                    mobBookmarks.Add(objBookmarkInstance.Key, objBMSBookmark)
                End If
            Next

        Catch e As Exception
            Throw e
        End Try
    End Function

    'MergeOperaBookmarks
    'Comment:	Parses the mobOPBrowser.Bookmarks property (Hashtable) and
    '           merges that set into the mobBookmarks property (Hashtable).
    'Input:		None
    'Output:	Boolean
    Friend Function MergeOperaBookmarks() As Boolean
        ' Same conversion as MergeFirefoxBookmarks, from OPBookmark values.
        Dim objBookmarkInstance As DictionaryEntry
        Dim objOperaBookmark As OPBookmark
        Dim objBMSBookmark As BMSBookmark

        Try
            'Parse Opera Bookmarks, add them to mobBookmarks
            For Each objBookmarkInstance In mobOPBrowser.Bookmarks
                'Folder Bookmarks & Separator Bookmarks has an empty URL
                If Not mobBookmarks.ContainsKey(objBookmarkInstance.Key) Then
                    objBMSBookmark = New BMSBookmark
                    objOperaBookmark = New OPBookmark
                    objOperaBookmark = CType(objBookmarkInstance.Value, OPBookmark)
                    objBMSBookmark.Comment = objOperaBookmark.Comment
                    objBMSBookmark.Created = objOperaBookmark.Created
                    objBMSBookmark.Icon = objOperaBookmark.Icon
                    objBMSBookmark.ID = objOperaBookmark.ID
                    objBMSBookmark.Image = objOperaBookmark.Image
                    objBMSBookmark.IsPersonalFolder = objOperaBookmark.IsPersonalFolder
                    objBMSBookmark.LastVisit = objOperaBookmark.LastVisit
                    objBMSBookmark.Name = objOperaBookmark.Name
                    objBMSBookmark.Path = objOperaBookmark.Path
                    objBMSBookmark.URL = objOperaBookmark.URL
                    objBMSBookmark.SortPosition = objOperaBookmark.SortPosition
                    objBMSBookmark.Accessed = Now
                    objBMSBookmark.Created = Now
                    objBMSBookmark.Modified = Now
                    mobBookmarks.Add(objBookmarkInstance.Key, objBMSBookmark)
                End If
            Next

        Catch e As Exception
            Throw e
        End Try
    End Function


#End Region


#Region "DiffBookmarks"

    'Will Populate the AddBookmarks and DeleteBookmarks hash to be applied against the mobBookmarks Master Bookmark
    'so we can get IE up to speed WRT to which bookmarks to add and delete.
    'MUST BE CALLED AFTER mobIEBrowser.LoadFavorites reads new bookmarks to mobIEBrowser.Bookmarks
    Friend Function DiffIEBookmarks() As Boolean

        ' Both lists are cleared first, so this replaces any earlier diff. Only keys are compared,
        ' so two bookmarks with the same key count as equal even if their other fields differ.
        Dim objBookmarkInstance As DictionaryEntry

        'Initialize the Bookmark Hashtables
        mobAddBookmarks.Clear()
        mobDeleteBookmarks.Clear()

        'Two passes: 1st to determine which bookmarks to ADD, 2nd to determine which bookmarks to DELETE
        Try

            'First pass determines which bookmarks to ADD; in this case, those bookmarks in mobIEBrowser.Bookmarks
            'that aren't in mobBookmarks
            For Each objBookmarkInstance In mobIEBrowser.Bookmarks

                'Folder Bookmarks & Separator Bookmarks has an empty URL, there is generally more than
                'one, potentially resulting in a conflict insertion
                If Not mobBookmarks.ContainsKey(objBookmarkInstance.Key) Then

                    mobAddBookmarks.Add(objBookmarkInstance.Key, objBookmarkInstance.Value)

                End If

            Next

            'Second pass determines which bookmarks to DELETE; in this case, those bookmarks in mobBookmarks
            'that aren't in mobIEBrowser.Bookmarks
            For Each objBookmarkInstance In mobBookmarks

                'Folder Bookmarks & Separator Bookmarks has an empty URL, there is generally more than
                'one, potentially resulting in a conflict insertion
                If Not mobIEBrowser.Bookmarks.ContainsKey(objBookmarkInstance.Key) Then

                    'Add the bookmark to the delete hash
                    mobDeleteBookmarks.Add(objBookmarkInstance.Key, objBookmarkInstance.Value)

                End If

            Next

        Catch e As Exception
            Throw e
        End Try

    End Function

    ''' <summary>
    ''' Each list is cleared only if it exists, so this can run before the tables are created.
    ''' </summary>
    Friend Function FlushAddDelete() As Boolean
        Try
            If Not mobAddBookmarks Is Nothing Then
                mobAddBookmarks.Clear()
            End If
            If Not mobDeleteBookmarks Is Nothing Then
                mobDeleteBookmarks.Clear()
            End If
            If Not mobIllegalAddBookmarks Is Nothing Then
                mobIllegalAddBookmarks.Clear()
            End If
            If Not mobIllegalDeleteBookmarks Is Nothing Then
                mobIllegalDeleteBookmarks.Clear()
            End If
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Unlike DiffIEBookmarks, this does not clear mobAddBookmarks or mobDeleteBookmarks, so
    ''' results accumulate across calls until FlushAddDelete. The extra ContainsKey tests on the
    ''' lists keep Hashtable.Add from throwing on a key already collected. Only keys are compared,
    ''' so a bookmark whose key matches but whose other fields differ is never listed.
    ''' </summary>
    Friend Function DiffBookmarks(ByVal State As Integer) As Boolean

        Dim objBookmarkInstance As DictionaryEntry

        'Two passes over the bookmark sets, filling the add and delete hashes
        Try

            ' State 0 treats mobServerBookmarks as the source: server-only keys go to the add list
            ' and local-only keys go to the delete list. State 1 reverses the roles, and state 4
            ' does the same as state 1 with mobMasterCopy in place of mobServerBookmarks. Example:
            ' server {A,B} and mobBookmarks {B,C} give add A and delete C for state 0, and delete
            ' A and add C for state 1. Any other state leaves the lists as they are.
            Select Case State
                Case TokenState.LOCALSTALE
                    'First pass determines which bookmarks to ADD; in this case, those bookmarks in mobServerBookmarks
                    'that aren't in mobBookmarks
                    For Each objBookmarkInstance In mobServerBookmarks
                        'Folder Bookmarks & Separator Bookmarks has an empty URL, there is generally more than
                        'one, potentially resulting in a conflict insertion
                        If (Not mobBookmarks.ContainsKey(objBookmarkInstance.Key)) AndAlso (Not mobAddBookmarks.ContainsKey(objBookmarkInstance.Key)) Then

                            mobAddBookmarks.Add(objBookmarkInstance.Key, objBookmarkInstance.Value)

                        End If
                    Next


                    'Second pass determines which bookmarks to DELETE; in this case, those bookmarks in mobBookmarks
                    'that aren't in mobServerBookmarks
                    For Each objBookmarkInstance In mobBookmarks

                        'Folder Bookmarks & Separator Bookmarks has an empty URL, there is generally more than
                        'one, potentially resulting in a conflict insertion
                        If (Not mobServerBookmarks.ContainsKey(objBookmarkInstance.Key)) AndAlso (Not mobDeleteBookmarks.ContainsKey(objBookmarkInstance.Key)) Then

                            'Add the bookmark to the delete hash
                            mobDeleteBookmarks.Add(objBookmarkInstance.Key, objBookmarkInstance.Value)

                        End If

                    Next

                Case TokenState.SERVERSTALE
                    'First pass determines which bookmarks to DELETE; in this case, those bookmarks in mobServerBookmarks
                    'that aren't in mobBookmarks
                    For Each objBookmarkInstance In mobServerBookmarks
                        'Folder Bookmarks & Separator Bookmarks has an empty URL, there is generally more than
                        'one, potentially resulting in a conflict insertion
                        If (Not mobBookmarks.ContainsKey(objBookmarkInstance.Key)) AndAlso (Not mobDeleteBookmarks.ContainsKey(objBookmarkInstance.Key)) Then

                            mobDeleteBookmarks.Add(objBookmarkInstance.Key, objBookmarkInstance.Value)

                        End If
                    Next


                    'Second pass determines which bookmarks to ADD; in this case, those bookmarks in mobBookmarks
                    'that aren't in mobServerBookmarks
                    For Each objBookmarkInstance In mobBookmarks

                        'Folder Bookmarks & Separator Bookmarks has an empty URL, there is generally more than
                        'one, potentially resulting in a conflict insertion
                        If (Not mobServerBookmarks.ContainsKey(objBookmarkInstance.Key)) AndAlso (Not mobAddBookmarks.ContainsKey(objBookmarkInstance.Key)) Then

                            'Add the bookmark to the add hash
                            mobAddBookmarks.Add(objBookmarkInstance.Key, objBookmarkInstance.Value)

                        End If

                    Next

                Case TokenState.MERGE
                    'First pass determines which bookmarks to DELETE; in this case, those bookmarks in mobMasterCopy
                    'that aren't in mobBookmarks
                    For Each objBookmarkInstance In mobMasterCopy
                        'Folder Bookmarks & Separator Bookmarks has an empty URL, there is generally more than
                        'one, potentially resulting in a conflict insertion
                        If (Not mobBookmarks.ContainsKey(objBookmarkInstance.Key)) AndAlso (Not mobDeleteBookmarks.ContainsKey(objBookmarkInstance.Key)) Then

                            mobDeleteBookmarks.Add(objBookmarkInstance.Key, objBookmarkInstance.Value)

                        End If
                    Next


                    'Second pass determines which bookmarks to ADD; in this case, those bookmarks in mobBookmarks
                    'that aren't in mobMasterCopy
                    For Each objBookmarkInstance In mobBookmarks

                        'Folder Bookmarks & Separator Bookmarks has an empty URL, there is generally more than
                        'one, potentially resulting in a conflict insertion
                        If (Not mobMasterCopy.ContainsKey(objBookmarkInstance.Key)) AndAlso (Not mobAddBookmarks.ContainsKey(objBookmarkInstance.Key)) Then

                            'Add the bookmark to the add hash
                            mobAddBookmarks.Add(objBookmarkInstance.Key, objBookmarkInstance.Value)

                        End If

                    Next

            End Select


        Catch e As Exception
            Throw e
        End Try

    End Function

#End Region

#Region "Apply Merge Methods"
    ''' <summary>
    ''' mobAddBookmarks is neither cleared nor checked here, so it must not already hold any key
    ''' collected below, or Hashtable.Add throws ArgumentException. The result is the set of keys
    ''' present in exactly one set. Example: {A,B} and {B,C} add A and C.
    ''' </summary>
    Friend Sub MergeBookmarkSets(ByVal BookmarkSet1 As Hashtable, ByVal BookmarkSet2 As Hashtable)
        Dim objBookmarkInstance As DictionaryEntry
        Try
            'First pass collects those bookmarks in BookmarkSet1
            'that aren't in BookmarkSet2
            For Each objBookmarkInstance In BookmarkSet1
                'Folder Bookmarks & Separator Bookmarks has an empty URL, there is generally more than
                'one, potentially resulting in a conflict insertion
                If Not BookmarkSet2.ContainsKey(objBookmarkInstance.Key) Then
                    mobAddBookmarks.Add(objBookmarkInstance.Key, objBookmarkInstance.Value)
                End If
            Next


            'Second pass collects those bookmarks in BookmarkSet2
            'that aren't in BookmarkSet1
            For Each objBookmarkInstance In BookmarkSet2

                'Folder Bookmarks & Separator Bookmarks has an empty URL, there is generally more than
                'one, potentially resulting in a conflict insertion
                If Not BookmarkSet1.ContainsKey(objBookmarkInstance.Key) Then
                    mobAddBookmarks.Add(objBookmarkInstance.Key, objBookmarkInstance.Value)
                End If
            Next
        Catch e As Exception
            Throw e
        End Try
    End Sub

    ''' <summary>
    ''' Only keys missing from DestinationTable are added. Existing entries keep their values, and
    ''' nothing is removed.
    ''' </summary>
    Friend Function ApplyMergedData(ByVal DifferenceSet As Hashtable, ByVal DestinationTable As Hashtable) As Boolean
        Dim objBookmarkInstance As DictionaryEntry

        Try
            For Each objBookmarkInstance In DifferenceSet
                If Not DestinationTable.ContainsKey(objBookmarkInstance.Key) Then
                    DestinationTable.Add(objBookmarkInstance.Key, objBookmarkInstance.Value)
                End If
            Next
        Catch e As Exception
            Throw e
        End Try
    End Function

#End Region

#Region "Apply Differences Methods"


    'mobBookmarks is the set of bookmark data in the XML format.  This function applies the add and delete hashes
    'against the relevant datasource, depending on the state.
    Friend Function ApplyDifferences(ByVal State As Integer) As Boolean
        Dim objBookmarkInstance As DictionaryEntry

        'First determine the state and the state change and then invoke the relevant methods

        mBookmarkModified = False
        ' mBookmarkModified was reset above so the notice below reflects only renames made by this
        ' call. It is raised once, however many names were rewritten.
        Try
            ' State 0 applies the lists to mobBookmarks, and states 1 and 4 apply them to
            ' mobServerBookmarks; any other value changes no table. Deletions run before
            ' additions, so a key in both lists ends up present with the value from
            ' mobAddBookmarks. The target table must not be the same object as either list, since
            ' changing a Hashtable while For Each walks it throws InvalidOperationException.
            Select Case State
                Case TokenState.LOCALSTALE
                    'Remove ALL bookmarks in the mobDeleteBookmarks, subsequently removing Browser Bookmarks
                    For Each objBookmarkInstance In mobDeleteBookmarks
                        ' AndAlso makes ReplaceIllegalCharacters run only for keys that pass the ContainsKey test,
                        ' so only bookmarks actually removed or added here can be renamed and
                        ' logged. Each value must be a BMSBookmark, or CType throws
                        ' InvalidCastException.
                        If mobBookmarks.ContainsKey(objBookmarkInstance.Key) AndAlso (Not ReplaceIllegalCharacters(CType(objBookmarkInstance.Value, BMSBookmark))) Then
                            mobBookmarks.Remove(objBookmarkInstance.Key)
                        End If
                    Next

                    'Add ALL bookmarks in the mobAddBookmarks, subsequently adding Browser Bookmarks
                    For Each objBookmarkInstance In mobAddBookmarks
                        If Not mobBookmarks.ContainsKey(objBookmarkInstance.Key) AndAlso (Not ReplaceIllegalCharacters(CType(objBookmarkInstance.Value, BMSBookmark))) Then
                            mobBookmarks.Add(objBookmarkInstance.Key, objBookmarkInstance.Value)
                        End If
                    Next
                Case TokenState.SERVERSTALE

                    For Each objBookmarkInstance In mobDeleteBookmarks
                        If mobServerBookmarks.ContainsKey(objBookmarkInstance.Key) AndAlso (Not ReplaceIllegalCharacters(CType(objBookmarkInstance.Value, BMSBookmark))) Then
                            mobServerBookmarks.Remove(objBookmarkInstance.Key)
                        End If
                    Next

                    For Each objBookmarkInstance In mobAddBookmarks
                        If Not mobServerBookmarks.ContainsKey(objBookmarkInstance.Key) AndAlso (Not ReplaceIllegalCharacters(CType(objBookmarkInstance.Value, BMSBookmark))) Then
                            mobServerBookmarks.Add(objBookmarkInstance.Key, objBookmarkInstance.Value)
                        End If
                    Next

                Case TokenState.MERGE
                    'Handles state where NO Sync has been applied and therefore the Master and Browser are completely in sync prior
                    'to the event.
                    'Remove ALL bookmarks in the mobDeleteBookmarks, subsequently removing Browser Bookmarks
                    For Each objBookmarkInstance In mobDeleteBookmarks
                        If mobServerBookmarks.ContainsKey(objBookmarkInstance.Key) AndAlso (Not ReplaceIllegalCharacters(CType(objBookmarkInstance.Value, BMSBookmark))) Then
                            mobServerBookmarks.Remove(objBookmarkInstance.Key)
                        End If
                    Next

                    For Each objBookmarkInstance In mobAddBookmarks
                        If Not mobServerBookmarks.ContainsKey(objBookmarkInstance.Key) AndAlso (Not ReplaceIllegalCharacters(CType(objBookmarkInstance.Value, BMSBookmark))) Then
                            mobServerBookmarks.Add(objBookmarkInstance.Key, objBookmarkInstance.Value)
                        End If
                    Next
            End Select

            'Notifies the user that a bookmark(s) name was replaced
            If mBookmarkModified Then
                RaiseEvent ShowNotice(My.Resources.Language.BookmarksHaveBeenDetected)
                mBookmarkModified = False
            End If

        Catch Ex As Exception
            Throw Ex
        End Try

    End Function

#End Region

#Region "Application of Changes"

    'WriteBookmarks
    'Comment:	Writes the XML bookmark data to the various browser formats
    'Input:		None
    'Output:	None
    Friend Function WriteBookmarks() As Boolean
        'Wrap with sync state below 
        Try
            ' The flag stays True for the whole write and is reset on both the normal and the
            ' exception path. Indices 1 to 5 are IE, Firefox, Netscape, Mozilla and Opera, as
            ' everywhere else in this class.
            gblnInCriticalProcess = True  'Marking Critical Process
            If garrSyncBrowser(1) = True Then
                ' IE is rewritten in two steps, FlushFavorites then AddFavorites, while the other
                ' browsers use a single WriteFavorites call. A browser is written only if it is
                ' enabled and its object exists.
                If mobIEBrowser IsNot Nothing Then
                    mobIEBrowser.FlushFavorites()
                    mobIEBrowser.AddFavorites()
                End If
            End If

            If garrSyncBrowser(2) = True Then
                If mobFFBrowser IsNot Nothing Then
                    mobFFBrowser.WriteFavorites()
                End If
            End If

            If garrSyncBrowser(3) Then
                If mobNSBrowser IsNot Nothing Then
                    mobNSBrowser.WriteFavorites()
                End If
            End If

            If garrSyncBrowser(4) Then
                If mobMZBrowser IsNot Nothing Then
                    mobMZBrowser.WriteFavorites()
                End If
            End If

            If garrSyncBrowser(5) Then
                If mobOPBrowser IsNot Nothing Then
                    mobOPBrowser.WriteFavorites()
                End If
            End If
            'Turn off Sync State at end of Critical Section
            gblnInCriticalProcess = False
        Catch ex As Exception
            gblnInCriticalProcess = False

            Throw ex
        Finally

        End Try

    End Function

#End Region

#Region "Utility Functions"

    Friend Function CopyTo(ByVal Source As Hashtable, ByVal Destination As Hashtable) As Boolean
        Dim objBookmarkInstance As DictionaryEntry

        ' Destination is cleared before the Source check, so a Nothing or empty Source leaves
        ' Destination empty. A Nothing Destination throws before the Try is entered.
        Destination.Clear()
        Try
            If Not Source Is Nothing AndAlso Source.Count > 0 Then
                For Each objBookmarkInstance In Source
                    If Not Destination.ContainsKey(objBookmarkInstance.Key) Then
                        Destination.Add(objBookmarkInstance.Key, objBookmarkInstance.Value)
                    End If
                Next
            End If
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' This rewrites Bookmark.Name in place when IllegalCharacterAction is 1, sets
    ''' mBookmarkModified, and records the old and new forms in mobIllegalDeleteBookmarks and
    ''' mobIllegalAddBookmarks. The key the bookmark is stored under in the calling table is not
    ''' changed.
    ''' </summary>
    Private Function ReplaceIllegalCharacters(ByVal Bookmark As BMSBookmark) As Boolean
        ' Each entry is a regular expression tested separately against the name. The
        ' backslash-escaped entries ("\?", "\|", "\*", "\\", "\/") are metacharacters or the
        ' backslash itself, while "<", ">", the double quote and ":" match literally. This list
        ' must stay identical to the one in ContainsIllegalCharacter.
        Dim IllegalCharacters() As String = {"\?", "\|", "\/", "\\", "<", ">", ChrW(34), "\*", ":"}
        Dim pattern As String

        Dim OldBookmark As New BMSBookmark

        Try
            If Not Bookmark Is Nothing Then
                ' Only the value 1 turns replacement on. Val yields 0 for text with no leading
                ' number, so a non-numeric setting leaves names untouched.
                If CInt(Val(GetRegistryKey("IllegalCharacterAction"))) = IllegalChars.Replace Then
                    'Replace Illegal Characters with User Supplied Input
                    For Each pattern In IllegalCharacters
                        If Regex.IsMatch(Bookmark.Name, pattern) Then
                            mBookmarkModified = True
                            'Backing up the original bookmark name
                            If OldBookmark.Name = "" Then
                                OldBookmark = Bookmark.DeepClone()
                            End If
                            ' Regex.Replace rewrites every occurrence of this character, not just
                            ' the first. Example: with replacement text r, "a:b:c" becomes
                            ' "arbrc".
                            Bookmark.Name = Regex.Replace(Bookmark.Name, pattern, CStr(gchrReplacementCharacter))
                        End If
                    Next

                    If Not OldBookmark Is Nothing AndAlso OldBookmark.Name <> "" Then
                        ' Both tables are keyed as Path & "\" & Name & URL. Example: Path "Links",
                        ' Name "a:b", URL "u" gives "Links\a:bu" for the old entry and
                        ' "Links\arbu" for the renamed one. A key already present is left as it
                        ' is.
                        If Not mobIllegalDeleteBookmarks.ContainsKey(OldBookmark.Path & "\" & OldBookmark.Name & OldBookmark.URL) Then
                            mobIllegalDeleteBookmarks.Add(OldBookmark.Path & "\" & OldBookmark.Name & OldBookmark.URL, OldBookmark)
                        End If
                        If Not mobIllegalAddBookmarks.ContainsKey(Bookmark.Path & "\" & Bookmark.Name & Bookmark.URL) Then
                            mobIllegalAddBookmarks.Add(Bookmark.Path & "\" & Bookmark.Name & Bookmark.URL, Bookmark)
                        End If
                    End If
                End If
                If Bookmark.URL <> "" Then
                    Return False
                Else
                    Return False
                End If

            Else
                Return False
            End If

        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Uses the same pattern list as ReplaceIllegalCharacters and returns True at the first character found. An
    ''' empty title gives False, and a Nothing title makes Regex.IsMatch throw
    ''' ArgumentNullException.
    ''' </summary>
    Friend Function ContainsIllegalCharacter(ByVal Title As String) As Boolean
        Dim IllegalCharacters() As String = {"\?", "\|", "\/", "\\", "<", ">", ChrW(34), "\*", ":"}
        Dim pattern As String

        Try
            For Each pattern In IllegalCharacters
                If Regex.IsMatch(Title, pattern) Then
                    Return True
                End If
            Next
            Return False
        Catch ex As Exception
            Throw ex
        End Try
    End Function
#End Region


#Region "Methods for Initial Sync"


    Friend Function LoadLocalBookmarks() As Boolean
        Try
            ' Unlike WriteBookmarks, there is no Nothing check, so every enabled browser's object
            ' must exist. gstrStatus is set before each load so it names the browser being read if
            ' the load throws.
            If garrSyncBrowser(1) = True Then
                gstrStatus = My.Resources.Language.LoadingIEFavorites
                mobIEBrowser.LoadFavorites()

            End If

            If garrSyncBrowser(2) = True Then
                gstrStatus = My.Resources.Language.LoadingFFFavorites
                mobFFBrowser.LoadFavorites()
            End If

            If garrSyncBrowser(3) = True Then
                gstrStatus = My.Resources.Language.LoadingNSFavorites
                mobNSBrowser.LoadFavorites()
            End If

            If garrSyncBrowser(4) = True Then
                gstrStatus = My.Resources.Language.LoadingMZFavorites
                mobMZBrowser.LoadFavorites()
            End If

            If garrSyncBrowser(5) = True Then
                gstrStatus = My.Resources.Language.LoadingOPFavorites
                mobOPBrowser.LoadFavorites()
            End If
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    Friend Function BuildMasterBookmarkSet() As Boolean

        Try
            ' mobBookmarks is cleared only when at least one browser is enabled; with none
            ' enabled, its previous contents are kept.
            If garrSyncBrowser(1) = True Or garrSyncBrowser(2) = True Or garrSyncBrowser(4) = True Or garrSyncBrowser(3) = True Or garrSyncBrowser(5) = True Then
                If mobBookmarks IsNot Nothing Then
                    mobBookmarks.Clear()
                End If
            End If

            'Load bookmark data into the mobBookmarks hashtable
            If garrSyncBrowser(1) = True Then
                ' The merge order IE, Firefox, Netscape, Mozilla, Opera decides which browser's
                ' entry is kept when several share a key.
                gstrStatus = My.Resources.Language.MergingIEFavorites
                Synchronizer.MergeIEBookmarks()

            End If

            If garrSyncBrowser(2) = True Then
                gstrStatus = My.Resources.Language.MergingFFavorites
                Synchronizer.MergeFirefoxBookmarks()
            End If

            If garrSyncBrowser(3) = True Then
                gstrStatus = My.Resources.Language.MergingNSFavorites
                Synchronizer.MergeNetscapeBookmarks()

            End If

            If garrSyncBrowser(4) = True Then
                gstrStatus = My.Resources.Language.MergingMZFavorites
                Synchronizer.MergeMozillaBookmarks()

            End If

            If garrSyncBrowser(5) = True Then
                gstrStatus = My.Resources.Language.LoadingOPFavorites
                Synchronizer.MergeOperaBookmarks()
            End If
            ' Reached only when every merge finished without an exception.
            gblnFirstTime = True
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' mobBookmarks is not cleared here, so browsers merge onto its current contents, and existing
    ''' keys keep their entries.
    ''' </summary>
    Friend Function MergeLocalBookmarkSets() As Boolean
        Try
            If garrSyncBrowser(1) Then
                gstrStatus = "Merging IE Favorites..."
                Synchronizer.MergeIEBookmarks()
            End If

            If garrSyncBrowser(2) Then
                gstrStatus = "Merging Firefox Favorites"
                Synchronizer.MergeFirefoxBookmarks()
            End If

            If garrSyncBrowser(3) Then
                gstrStatus = "Merging Netscape Favorites"
                Synchronizer.MergeNetscapeBookmarks()
            End If

            If garrSyncBrowser(4) Then
                gstrStatus = "Merging Mozilla Favorites"
                Synchronizer.MergeMozillaBookmarks()
            End If

            If garrSyncBrowser(5) Then
                gstrStatus = "Merging Opera Favorites"
                Synchronizer.MergeOperaBookmarks()
            End If

        Catch ex As Exception
            Throw ex
        End Try
    End Function

    Friend Function LoadSyncedBookmarks() As Boolean
        Try
            ' Only the browser that triggered the sync is reloaded, and only if it is enabled. A
            ' value outside 1 to 5 loads nothing.
            Select Case gintSyncTriggeredBy
                Case 1
                    If garrSyncBrowser(1) Then
                        gstrStatus = My.Resources.Language.LoadingIEFavorites
                        mobIEBrowser.LoadFavorites()
                    End If

                Case 2
                    If garrSyncBrowser(2) Then
                        gstrStatus = My.Resources.Language.LoadingFFFavorites
                        mobFFBrowser.LoadFavorites()
                    End If

                Case 3
                    If garrSyncBrowser(3) Then
                        gstrStatus = My.Resources.Language.LoadingNSFavorites
                        mobNSBrowser.LoadFavorites()
                    End If

                Case 4
                    If garrSyncBrowser(4) Then
                        gstrStatus = My.Resources.Language.LoadingMZFavorites
                        mobMZBrowser.LoadFavorites()
                    End If

                Case 5
                    If garrSyncBrowser(5) Then
                        gstrStatus = My.Resources.Language.LoadingOPFavorites
                        mobOPBrowser.LoadFavorites()
                    End If
            End Select
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    Friend Function MergeSyncedBookmarkSets() As Boolean
        Try
            ' mobBookmarks is always emptied for IE. For the other browsers it is emptied only
            ' while that browser is running; otherwise its current contents are kept for the diff
            ' below.
            If gintSyncTriggeredBy = 1 Then
                mobBookmarks.Clear()
            ElseIf gintSyncTriggeredBy = 2 And IsRunning(2) Then
                mobBookmarks.Clear()
            ElseIf gintSyncTriggeredBy = 4 And IsRunning(4) Then
                mobBookmarks.Clear()
            ElseIf gintSyncTriggeredBy = 3 And IsRunning(3) Then
                mobBookmarks.Clear()
            ElseIf gintSyncTriggeredBy = 5 And IsRunning(5) Then
                mobBookmarks.Clear()
            End If

            Select Case gintSyncTriggeredBy
                Case 1
                    If garrSyncBrowser(1) Then
                        Synchronizer.MergeIEBookmarks()
                    End If

                Case 2
                    If garrSyncBrowser(2) Then
                        If IsRunning(2) Then
                            If garrIsBrowserCurrent(2) Then
                                ' Firefox takes the same path whether or not it is marked current.
                                ' mobBookmarks is rebuilt from mobMasterCopy, and the MASTERSTALE
                                ' diff applied with state 0 gives it the browser's keys.
                                Synchronizer.CopyTo(mobMasterCopy, mobBookmarks)
                                DiffBookmarkSets(mobFFBrowser.Bookmarks, TokenState.MASTERSTALE)
                            Else
                                Synchronizer.CopyTo(mobMasterCopy, mobBookmarks)
                                DiffBookmarkSets(mobFFBrowser.Bookmarks, TokenState.MASTERSTALE)
                            End If
                            ApplyDifferences(TokenState.LOCALSTALE)
                        Else
                            ' When Firefox is not running, mobBookmarks was not cleared, so it is
                            ' diffed as it stands, takes the browser's keys, and WriteFavorites is
                            ' then called.
                            DiffBookmarkSets(mobFFBrowser.Bookmarks, TokenState.MASTERSTALE)
                            ApplyDifferences(TokenState.LOCALSTALE)
                            mobFFBrowser.WriteFavorites()
                        End If
                    End If

                Case 3
                    If garrSyncBrowser(3) Then
                        If IsRunning(3) Then
                            If garrIsBrowserCurrent(3) Then
                                Synchronizer.CopyTo(mobMasterCopy, mobBookmarks)
                                DiffBookmarkSets(mobNSBrowser.Bookmarks, TokenState.MASTERSTALE)
                            Else
                                Synchronizer.CopyTo(mobMasterCopy, mobBookmarks)
                            End If
                            ApplyDifferences(TokenState.LOCALSTALE)
                        ElseIf Not garrIsBrowserCurrent(3) Then
                            ' Here the delete list holds only keys absent from mobBookmarks, and
                            ' the add list holds only keys already in it. ApplyDifferences(0)
                            ' therefore leaves mobBookmarks unchanged before WriteFavorites is
                            ' called.
                            DiffBookmarkSets(mobNSBrowser.Bookmarks, TokenState.BROWSERSTALE)
                            ApplyDifferences(TokenState.LOCALSTALE)
                            mobNSBrowser.WriteFavorites()
                        Else
                            ' A browser that is not running and is already current needs no work
                            ' and reports False. Every other path that completes returns True.
                            Return False
                        End If
                    End If

                Case 4
                    If garrSyncBrowser(4) Then
                        If IsRunning(4) Then
                            If garrIsBrowserCurrent(4) Then
                                Synchronizer.CopyTo(mobMasterCopy, mobBookmarks)
                                DiffBookmarkSets(mobMZBrowser.Bookmarks, TokenState.MASTERSTALE)
                            Else
                                Synchronizer.CopyTo(mobMasterCopy, mobBookmarks)
                            End If
                            ApplyDifferences(TokenState.LOCALSTALE)
                        ElseIf Not garrIsBrowserCurrent(4) Then
                            DiffBookmarkSets(mobMZBrowser.Bookmarks, TokenState.BROWSERSTALE)
                            ApplyDifferences(TokenState.LOCALSTALE)
                            mobMZBrowser.WriteFavorites()
                        Else
                            Return False
                        End If
                    End If

                Case 5
                    If garrSyncBrowser(5) Then
                        If IsRunning(5) Then
                            If garrIsBrowserCurrent(5) Then
                                Synchronizer.CopyTo(mobMasterCopy, mobBookmarks)
                                DiffBookmarkSets(mobOPBrowser.Bookmarks, TokenState.MASTERSTALE)
                            Else
                                Synchronizer.CopyTo(mobMasterCopy, mobBookmarks)
                            End If
                            ApplyDifferences(TokenState.LOCALSTALE)
                        ElseIf Not garrIsBrowserCurrent(5) Then
                            DiffBookmarkSets(mobOPBrowser.Bookmarks, TokenState.BROWSERSTALE)
                            ApplyDifferences(TokenState.LOCALSTALE)
                            mobOPBrowser.WriteFavorites()
                        Else
                            Return False
                        End If
                    End If
            End Select

            Return True
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Both lists are cleared first, and each pass walks one Hashtable's unique keys into a
    ''' different list, so no duplicate check is needed. MASTERSTALE treats the browser set as the
    ''' source, and BROWSERSTALE treats mobBookmarks as the source. Example: browser {A,B} and
    ''' mobBookmarks {B,C}: MASTERSTALE adds A and deletes C, while BROWSERSTALE deletes A and adds
    ''' C.
    ''' </summary>
    Friend Function DiffBookmarkSets(ByVal BookmarkSet As Hashtable, ByVal state As TokenState) As Boolean
        Dim objBookmarkInstance As DictionaryEntry

        mobAddBookmarks.Clear()
        mobDeleteBookmarks.Clear()
        Try
            Select Case state
                Case TokenState.MASTERSTALE
                    'Bookmarks in the browser set that aren't in mobBookmarks are added
                    For Each objBookmarkInstance In BookmarkSet
                        If Not mobBookmarks.ContainsKey(objBookmarkInstance.Key) Then
                            mobAddBookmarks.Add(objBookmarkInstance.Key, objBookmarkInstance.Value)
                        End If
                    Next

                    'Bookmarks in mobBookmarks that aren't in the browser set are deleted
                    For Each objBookmarkInstance In mobBookmarks
                        If Not BookmarkSet.ContainsKey(objBookmarkInstance.Key) Then
                            mobDeleteBookmarks.Add(objBookmarkInstance.Key, objBookmarkInstance.Value)
                        End If
                    Next

                Case TokenState.BROWSERSTALE
                    'Bookmarks in the browser set that aren't in mobBookmarks are deleted
                    For Each objBookmarkInstance In BookmarkSet
                        If Not mobBookmarks.ContainsKey(objBookmarkInstance.Key) Then
                            mobDeleteBookmarks.Add(objBookmarkInstance.Key, objBookmarkInstance.Value)
                        End If
                    Next

                    'Bookmarks in mobBookmarks that aren't in the browser set are added
                    For Each objBookmarkInstance In mobBookmarks
                        If Not BookmarkSet.ContainsKey(objBookmarkInstance.Key) Then
                            mobAddBookmarks.Add(objBookmarkInstance.Key, objBookmarkInstance.Value)
                        End If
                    Next
            End Select
        Catch ex As Exception

        End Try
    End Function

#End Region

#Region "Register Filesystem Watcher Events"

    ''' <summary>
    ''' An exception from one browser stops the browsers after it from being started, and the
    ''' exception is not passed to the caller.
    ''' </summary>
    Friend Function StartFSWatchers() As Boolean
        Try
            If garrSyncBrowser(1) Then mobIEBrowser.StartWatch()
            If garrSyncBrowser(2) Then mobFFBrowser.StartWatch()
            If garrSyncBrowser(3) Then mobNSBrowser.StartWatch()
            If garrSyncBrowser(4) Then mobMZBrowser.StartWatch()
            If garrSyncBrowser(5) Then mobOPBrowser.StartWatch()
        Catch ex As Exception

        End Try
    End Function

    ''' <summary>
    ''' An exception from one browser stops the browsers after it from being stopped, and the
    ''' exception is not passed to the caller.
    ''' </summary>
    Friend Function StopFSWatchers() As Boolean
        Try
            If garrSyncBrowser(1) Then mobIEBrowser.StopWatch()
            If garrSyncBrowser(2) Then mobFFBrowser.StopWatch()
            If garrSyncBrowser(3) Then mobNSBrowser.StopWatch()
            If garrSyncBrowser(4) Then mobMZBrowser.StopWatch()
            If garrSyncBrowser(5) Then mobOPBrowser.StopWatch()
        Catch ex As Exception

        End Try
    End Function

#End Region

End Class
