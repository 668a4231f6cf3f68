Imports System.IO
Imports System.IO.Path
Imports System.Runtime.Serialization.Formatters.Soap
Imports System.Runtime.Serialization.Formatters
Imports System.Xml
Imports System.Web
''' <summary>
''' Saves and loads SOAP-serialized bookmark tables and writes a bookmarks HTML backup from a
''' TreeView. It also reads such a file back one line at a time. Parseline keeps Static state
''' between calls, so the lines of a file must be fed to it in order.
''' </summary>
Public Class BMSPersist


    ''' <summary>
    ''' Supplies the OpenList, OpenTerm and CloseList markup that WriteHTMLNodes puts around each
    ''' level and entry; every recursive call uses this one instance.
    ''' </summary>
    Dim Write As New FFWriteFile

    ''' <summary>
    ''' Serializes the whole table with SoapFormatter into one XML file per browser, in the folder
    ''' that holds the running executable. FileMode.Create replaces any earlier file, so each call
    ''' stores a full snapshot rather than adding to one. Missing-file and load errors are swallowed
    ''' without a message; any other error is rethrown to the caller.
    ''' </summary>
    Friend Sub Persist(ByVal oHashtable As Hashtable, ByVal BrowserTag As BrowserType)
        Dim strSpecialFolderAppData As String
        Dim newfile As String = ""
        gstrStatus = My.Resources.Language.WritingIEControlFile
        ' Maps the browser to the middle part of the file name, so each browser's table goes to
        ' its own file; a value with no case here leaves newfile empty and the name ends in
        ' "..xml".
        Select Case BrowserTag
            Case BrowserType.AOL
                newfile = "aol"
            Case BrowserType.Firefox
                newfile = "firefox"
            Case BrowserType.IE
                newfile = "ie"
            Case BrowserType.Mozilla
                newfile = "mozilla"
            Case BrowserType.Netscape
                newfile = "netscape"
            Case BrowserType.Opera
                newfile = "opera"
            Case BrowserType.MasterSet : newfile = "syncit"
        End Select
        ' The folder is found by cutting the executable's file name off its full path, which holds
        ' only when the file is named after the product: for a path ending "\Apps\Tool.exe" and
        ' product "Tool", the last 8 characters are removed, leaving a path ending "\Apps\".
        Dim strAppName As String = Application.ProductName & ".exe"
        strSpecialFolderAppData = Application.ExecutablePath.Remove(Application.ExecutablePath.Length - strAppName.Length, strAppName.Length)

        Dim actualpath As String

        Try
            ' For the Firefox tag the file name is the GetLastEmail value followed by
            ' ".firefox.xml".
            actualpath = AddTrailing(strSpecialFolderAppData, "\"c) & GetLastEmail() & "." & newfile & ".xml"
            Dim oStream As New FileStream(actualpath, FileMode.Create)
            Dim oFormatter As New SoapFormatter

            oFormatter.Serialize(oStream, oHashtable)

            oStream.Close()
        Catch ex As FileNotFoundException
        Catch ex As FileLoadException
        Catch ex As Exception
            ' unable to save bookmarks
            Throw ex
        End Try

    End Sub

    ''' <summary>
    ''' Writes the add bank and the delete bank as two separate SOAP files in Filepath: .bmsadd.xml
    ''' from mobAddBookmarks and .bmsdelete.xml from mobDeleteBookmarks. DeSerializeAddDelete reads
    ''' the same two names back and FlushAddDeleteBanks deletes them, so all three methods must
    ''' build the names the same way.
    ''' </summary>
    Friend Sub SerializeAddDelete(ByVal Filepath As String)
        'Write all the bookmarks that we need from the before and after banks
        Try
            gstrStatus = My.Resources.Language.WritingFirefoxBookmarks
            'Each bank is the whole difference from the browser's file: it replaces the last one
            Dim actualpath As String = AddTrailing(Filepath, "\"c) & GetLastEmail() & ".bmsadd.xml"
            Dim oStream As New FileStream(actualpath, FileMode.Create)
            Dim oFormatter As New SoapFormatter

            oFormatter.Serialize(oStream, mobAddBookmarks)
            oStream.Close()

            ' The second file is written only after the first stream is closed, so a failure here
            ' leaves a new add file next to an older or absent delete file.
            actualpath = AddTrailing(Filepath, "\"c) & GetLastEmail() & ".bmsdelete.xml"
            Dim oStream2 As New FileStream(actualpath, FileMode.Create)
            Dim oFormatter2 As New SoapFormatter

            oFormatter2.Serialize(oStream2, mobDeleteBookmarks)
            oStream2.Close()

        Catch ex As FileNotFoundException
        Catch ex As FileLoadException
        Catch ex As Exception
            ' the banks were not saved: the caller must not take the write as done
            Throw ex
        End Try

    End Sub

    ''' <summary>
    ''' Loads the two bank files written by SerializeAddDelete into mobAddBank and mobDeleteBank. A
    ''' missing add file raises FileNotFoundException, which is swallowed before the delete file is
    ''' opened, so both banks keep their previous values. A missing delete file leaves only the add
    ''' bank updated.
    ''' </summary>
    Friend Sub DeSerializeAddDelete(ByVal Filepath As String)
        Try
            gstrStatus = "De-Serializing Firefox Tracking Files"
            gstrStatus = My.Resources.Language.WritingFirefoxBookmarks
            Dim actualpath As String = AddTrailing(Filepath, "\"c) & GetLastEmail() & ".bmsadd.xml"
            ' FileMode.Open fails rather than creating the file, which sends a missing bank into
            ' the silent FileNotFoundException handler.
            Using oStream As New FileStream(actualpath, FileMode.Open)
                Dim oFormatter As New SoapFormatter
                'One table a file: Mono's SoapFormatter closes the stream once it has read it
                mobAddBank = oFormatter.Deserialize(oStream)
            End Using

            actualpath = AddTrailing(Filepath, "\"c) & GetLastEmail() & ".bmsdelete.xml"
            Using oStream2 As New FileStream(actualpath, FileMode.Open)
                Dim oFormatter2 As New SoapFormatter
                mobDeleteBank = oFormatter2.Deserialize(oStream2)
            End Using
        Catch ex As FileNotFoundException
        Catch ex As FileLoadException
        Catch ex As Exception
            Throw ex
        End Try

    End Sub

    ''' <summary>
    ''' Deletes both bank files. File.Delete does not raise an error for a file that is already
    ''' gone, so a missing bank file passes quietly. A missing folder raises
    ''' DirectoryNotFoundException, which is logged as an error and rethrown. The FileNotFound and
    ''' FileLoad handlers log a warning and return, so if the first delete raised one of them the
    ''' second file stays.
    ''' </summary>
    Friend Sub FlushAddDeleteBanks(ByVal Filepath As String)
        Try

            Dim actualpath As String = AddTrailing(Filepath, "\"c) & GetLastEmail() & ".bmsadd.xml"
            File.Delete(actualpath)

            actualpath = AddTrailing(Filepath, "\"c) & GetLastEmail() & ".bmsdelete.xml"
            File.Delete(actualpath)
        Catch ex As FileNotFoundException
            LogIT("BMSPersist.FlushAddDeleteBanks (FileNotFoundException) - " & ex.ToString, EventLogEntryType.Warning)
            Return
        Catch ex As FileLoadException
            LogIT("BMSPersist.FlushAddDeleteBanks (FileLoadException) - " & ex.ToString, EventLogEntryType.Warning)
            Return
        Catch ex As Exception
            LogIT("BMSPersist.FlushAddDeleteBanks (Exception) - " & ex.ToString, EventLogEntryType.Error)
            Throw ex
        End Try
    End Sub

    'Write the backup HTML files from TreeNode Collection
    Friend Sub WriteBackupHTML(ByVal Nodes As TreeNodeCollection, ByVal oWrite As StreamWriter)

        Try
            ' Only top-level nodes whose text is exactly "Favorites" (a case-sensitive comparison)
            ' and that have children are written. Their children, not the node itself, form the
            ' outermost list, and each matching node writes its own list.
            For Each node As TreeNode In Nodes
                If node.Nodes.Count > 0 AndAlso String.Compare(node.Text, "Favorites") = 0 Then
                    WriteHTMLNodes(node.Nodes, oWrite)
                End If
            Next
        Catch ex As Exception
            Throw ex
        End Try

    End Sub

    'Write the backup HTML files from TreeNode Collection
    Friend Function WriteHTMLNodes(ByVal Nodes As TreeNodeCollection, ByVal owrite As StreamWriter) As Boolean

        ' Writes one list level for Nodes and recurses into every folder, so the HTML nesting
        ' follows the tree. A tagged node with a URL becomes a link, and a tagged node without a
        ' URL writes only its text. An untagged node is a folder heading followed by its own list,
        ' which is written even when the folder is empty.
        Try
            Dim Inner As Array
            Dim Path As String
            Dim bmData As BMSBookmark
            owrite.Write(Write.OpenList)
            For Each node As TreeNode In Nodes
                ' The fresh object is replaced at once when the node has a tag; for untagged nodes
                ' it is never read.
                bmData = New BMSBookmark
                If Not node.Tag Is Nothing Then
                    bmData = CType(node.Tag, BMSBookmark)
                    If bmData.URL <> "" Then
                        Inner = Split(node.FullPath, "\")
                        ' Drops the first segment of FullPath, the root node's text: for
                        ' "Favorites\News\Site", removing "Favorites" leaves "\News\Site", and
                        ' stripping the leading backslash gives "News\Site".
                        Path = DeleteLeading(node.FullPath.Remove(0, Inner(0).length), "\"c)
                        'Get latest info from Original bookmark
                        If mobFFBrowser.FFBookmarks.ContainsKey(Path & bmData.URL) Then
                            bmData = mobFFBrowser.FFBookmarks(Path & bmData.URL)
                        End If
                        ' Each attribute is written only when its value is non-empty, so absent
                        ' fields produce no empty attributes; values are written as stored,
                        ' without HTML encoding.
                        owrite.Write(Write.OpenTerm & "<A HREF=""" & bmData.URL & """")
                        If bmData.ShortcutURL <> "" Then owrite.Write(" SHORTCUTURL=""" & bmData.ShortcutURL & """")
                        If bmData.Icon <> "" Then owrite.Write(" ICON=""" & bmData.Icon & """")
                        If bmData.LastModified <> "" Then owrite.Write(" LAST_MODIFIED=""" & bmData.LastModified & """")
                        If bmData.LastVisit <> "" Then owrite.Write(" LAST_VISIT=""" & bmData.LastVisit & """")
                        If bmData.CharSet <> "" Then owrite.Write(" LAST_CHARSET=""" & bmData.CharSet & """")
                        If bmData.FeedURL <> "" Then owrite.Write(" FEEDURL=""" & bmData.FeedURL & """")
                        If bmData.ID <> "" Then owrite.Write(" ID=""" & bmData.ID & """")
                        ' The name closes the tag and ends the line; a comment follows on its own
                        ' "<DD>" line, which Parseline attaches to the previous link when the file
                        ' is read back.
                        If bmData.Name <> "" Then owrite.Write(">" & bmData.Name & "</A>" & vbCrLf)
                        If bmData.Comment <> "" Then owrite.WriteLine("<DD>" & bmData.Comment)
                    Else
                        ' A tagged node with an empty URL writes just its text after the term
                        ' opener, with no tag around it.
                        owrite.Write(Write.OpenTerm)
                        owrite.Write(node.Text)
                    End If
                Else
                    owrite.Write(Write.OpenTerm)
                    ' The folder whose text matches the saved personal toolbar name is written
                    ' with the attributes Parseline captured on reading, including
                    ' PERSONAL_TOOLBAR_FOLDER="true". Every other folder gets no dates and a new
                    ' ID made from "rdf:#$" and GetUniqueID each time it is written.
                    If String.Compare(mobFFBrowser.PersonalToolbarName, node.Text) = 0 Then
                        owrite.Write("<H3")
                        If mobFFBrowser.PersonalToolbarAddDate <> "" Then owrite.Write(" ADD_DATE=""" & mobFFBrowser.PersonalToolbarAddDate & """")
                        If mobFFBrowser.PersonalToolbarModifiedDate <> "" Then owrite.Write(" LAST_MODIFIED=""" & mobFFBrowser.PersonalToolbarModifiedDate & """")
                        owrite.Write(" PERSONAL_TOOLBAR_FOLDER=""true""")
                        If mobFFBrowser.PersonalToolbarID <> "" Then owrite.Write(" ID=""" & mobFFBrowser.PersonalToolbarID & """")
                        owrite.Write(">" & node.Text & "</H3>" & vbCrLf)
                        If mobFFBrowser.PersonalToolbarComments <> "" Then owrite.WriteLine("<DD>" & mobFFBrowser.PersonalToolbarComments)
                    Else
                        Dim strFolderID As String = "rdf:#$" & BMSEncrypt.GetUniqueID()
                        owrite.Write("<H3 ID=""" & strFolderID & """>" & node.Text & "</H3>" & vbCrLf)
                    End If
                    ' The folder's children are written as a nested list right after its heading.
                    WriteHTMLNodes(node.Nodes, owrite)
                End If
            Next
            owrite.Write(Write.CloseList)
        Catch ex As Exception
            Throw ex
        End Try

    End Function
    ''' <summary>
    ''' Fills mobBookmarks with the links from a bookmarks HTML file. An empty file returns False
    ''' and leaves mobBookmarks as it was; otherwise the table is cleared first and True is returned
    ''' after the last line. A missing or unloadable file is caught and the function returns False;
    ''' other errors are rethrown, and Finally closes the reader in every case.
    ''' </summary>
    Public Function RestoreBackupHTML(ByVal strFileName As String) As Boolean
        Dim strKey As String
        Dim lngSortPos As Long
        Dim oRead As IO.StreamReader = Nothing
        Try
            oRead = File.OpenText(strFileName)
            If oRead.BaseStream.Length > 0 Then
                mobBookmarks.Clear()
                While oRead.Peek() <> -1 ' EndOfStream
                    ' Lines are trimmed before parsing because Parseline chooses its handler from
                    ' the first four characters, and indentation would hide the tag.
                    Dim strbuffer As String = Trim(oRead.ReadLine)
                    Dim bookmark As New FFBookmark
                    bookmark = Parseline(strbuffer)
                    If Not bookmark Is Nothing Then
                        ' Only the link branch of Parseline assigns Name and URL; entries where
                        ' either is Nothing are skipped, which drops headings, closing tags and
                        ' the other line kinds.
                        If bookmark.Name Is Nothing Or bookmark.URL Is Nothing Then Continue While

                        ' A root-level link gets "\" as its path, so its key still begins with a
                        ' backslash.
                        If bookmark.Path = "" Then bookmark.Path = "\"
                        strKey = AddTrailing(bookmark.Path, "\"c) & bookmark.Name & bookmark.URL
                        If Not mobBookmarks.ContainsKey(strKey) Then
                            ' SortPosition counts only the entries actually added, from 1 in file
                            ' order: with three links where the second repeats the first, the
                            ' positions are 1 and 2.
                            lngSortPos += 1
                            bookmark.SortPosition = lngSortPos
                            mobBookmarks.Add(strKey, bookmark)
                        End If

                    End If
                End While
                oRead.Close()
                Return True
            Else
                Return False
            End If
        Catch ex As FileLoadException
            ' "There was an error opening the backup file."
        Catch ex As FileNotFoundException
            ''"Could not find the backup file.  A browser type of firefox must be specified for a system default backup file."
        Catch ex As Exception
            Throw ex
        Finally
            If Not oRead Is Nothing Then oRead.Close()
        End Try
    End Function

    ''' <summary>
    ''' Parses one trimmed line and returns an FFBookmark, which is filled only for link lines;
    ''' other lines update mobFFBrowser or the Static state instead. Static locals keep their values
    ''' between calls on the same instance, so the folder stack and last key carry from line to line
    ''' and on into the next file read. An ArgumentOutOfRangeException, such as a missing closing
    ''' quote giving a negative length, ends that line and returns the fields already set.
    ''' </summary>
    Private Function Parseline(ByVal Line As String) As FFBookmark
        Dim bmData As New FFBookmark
        ' Holds the names of the open folders with the innermost on top: each heading pushes its
        ' name and each "</DL" or "</DT" line pops one.
        Static mstackFolders As New Collections.Stack
        Static mstrComments As String
        ' Key of the last link or heading, used by a following "<DD>" line to find where its
        ' comment belongs.
        Static mstrLastKey As String


        Dim stroutval As String
        Dim strtagval As String
        Dim strLineID As String
        Dim strStartTag As String
        Dim strFolderName As String
        Dim strHeadingTag As String
        Dim Path As String
        Dim arrFolders As Array
        '
        Dim strFullPath As String = ""
        '
        '
        'Firefox Bookmark tags
        Dim dlposition As Integer
        Dim aposition As Integer
        Dim hposition As Integer

        Dim intFeedURLPos As Integer
        Dim intIconPos As Integer
        Dim intLastVisitPos As Integer
        Dim intLastModifiedPos As Integer
        Dim intLastCharSetPos As Integer
        Dim intPersonalToolbarPos As Integer
        Dim intAddDatePos As Integer
        Dim intIDPos As Integer
        Dim intHREFPos As Integer
        Dim intNamePos As Integer
        Dim intShortcutPos As Integer
        Const cstrOpenAHREFElements As String = "<A HREF="
        Const cstrOpenHElements As String = "<H"
        Const cstrOpenDLElements As String = "<DL>"
        Const cstrOpenDTElements As String = "<DT>"
        Try
            If Line.Length > 0 Then
                ' The first four characters select the handler; a non-empty line shorter than four
                ' characters throws ArgumentOutOfRangeException and comes back as an empty
                ' bookmark.
                strStartTag = Line.Substring(0, 4)
            Else
                strStartTag = ""
            End If
            Select Case strStartTag
                Case cstrOpenDLElements
                    strtagval = "ID="
                    dlposition = Line.IndexOf(strtagval)
                    If dlposition <> -1 Then
                        strLineID = Line.Substring(dlposition + strtagval.Length)
                    End If
                Case cstrOpenDTElements
                    strtagval = cstrOpenAHREFElements
                    aposition = Line.IndexOf(strtagval)
                    If aposition <> -1 Then
                        ' Each offset adds the attribute name's length plus one for the opening
                        ' quote, so it points at the first character of the value. In a line
                        ' starting <DT><A HREF=", "A HREF=" is found at 5, and 5 + 8 = 13 is the
                        ' first URL character. Testing for greater than zero works because the
                        ' line starts with "<DT>".
                        If Line.IndexOf(" ID=") > 0 Then intIDPos = Line.IndexOf(" ID=") + 5
                        If Line.IndexOf("A HREF=") > 0 Then intHREFPos = Line.IndexOf("A HREF=") + 8
                        If Line.IndexOf("LAST_CHARSET=") > 0 Then intLastCharSetPos = Line.IndexOf("LAST_CHARSET=") + 14
                        If Line.IndexOf("LAST_VISIT=") > 0 Then intLastVisitPos = Line.IndexOf("LAST_VISIT=") + 12
                        If Line.IndexOf("LAST_MODIFIED=") > 0 Then intLastModifiedPos = Line.IndexOf("LAST_MODIFIED=") + 15
                        If Line.IndexOf("ICON=") > 0 Then intIconPos = Line.IndexOf("ICON=") + 6
                        If Line.IndexOf("FEEDURL=") > 0 Then intFeedURLPos = Line.IndexOf("FEEDURL=") + 9
                        If Line.IndexOf("SHORTCUTURL=") > 0 Then intShortcutPos = Line.IndexOf("SHORTCUTURL=") + 13
                        ' The name starts after the first quote-and-bracket in the line, which
                        ' closes the last attribute, and runs to "</A>"; only the name is
                        ' HTML-decoded here.
                        intNamePos = Line.IndexOf("""" & ">") + 2
                        strFolderName = HttpUtility.HtmlDecode(Line.Substring(intNamePos, Line.IndexOf("</A>", intNamePos) - intNamePos))
                        bmData.Name = strFolderName
                        ' Each value runs from its offset to the next double quote.
                        If intIDPos > 0 Then bmData.ID = Line.Substring(intIDPos, Line.IndexOf("""", intIDPos) - intIDPos)
                        bmData.URL = Line.Substring(intHREFPos, Line.IndexOf("""", intHREFPos) - intHREFPos)
                        If intShortcutPos > 0 Then bmData.ShortcutURL = Line.Substring(intShortcutPos, Line.IndexOf("""", intShortcutPos) - intShortcutPos)
                        If intFeedURLPos > 0 Then bmData.FeedURL = Line.Substring(intFeedURLPos, Line.IndexOf("""", intFeedURLPos) - intFeedURLPos)
                        If intIconPos > 0 Then bmData.Icon = Line.Substring(intIconPos, Line.IndexOf("""", intIconPos) - intIconPos)
                        If intLastCharSetPos > 0 Then bmData.CharSet = Line.Substring(intLastCharSetPos, Line.IndexOf("""", intLastCharSetPos) - intLastCharSetPos)
                        If intLastVisitPos > 0 Then bmData.LastVisit = Line.Substring(intLastVisitPos, Line.IndexOf("""", intLastVisitPos) - intLastVisitPos)
                        If intLastModifiedPos > 0 Then bmData.LastModified = Line.Substring(intLastModifiedPos, Line.IndexOf("""", intLastModifiedPos) - intLastModifiedPos)
                        ' Stack.ToArray lists the top first, so reversing gives outermost to
                        ' innermost. Pushes of "Toolbar" then "News" give "Toolbar\News\", and
                        ' removing the trailing backslash leaves "Toolbar\News".
                        arrFolders = mstackFolders.ToArray
                        Array.Reverse(arrFolders)
                        For Each foldername As String In arrFolders
                            strFullPath &= foldername & "\"
                        Next
                        '
                        ' Delete trailing slash as it is known that firefox will by adding them
                        strFullPath = DeleteTrailing(strFullPath, "\"c)
                        bmData.Path = HttpUtility.HtmlDecode(strFullPath)
                        ' The stored path is decoded but the key below uses the raw text; a
                        ' root-level link gets "\" in its key, as RestoreBackupHTML uses for an
                        ' empty path.
                        If strFullPath = "" Then strFullPath = "\"
                        mstrLastKey = AddTrailing(strFullPath, "\"c) & bmData.Name & bmData.URL

                    End If
                    ' Every "<DT>" line is also checked for a heading. Offsets set by the link
                    ' block are overwritten only when the heading holds the same attribute.
                    strtagval = cstrOpenHElements
                    aposition = Line.IndexOf(strtagval)
                    If aposition <> -1 Then
                        If Line.IndexOf(cstrOpenHElements) > 0 Then hposition = Line.IndexOf(cstrOpenHElements) + 1
                        If Line.IndexOf("</H") > 0 Then dlposition = Line.IndexOf("</H") + 2
                        If Line.IndexOf(" ID=") > 0 Then intIDPos = Line.IndexOf(" ID=") + 5
                        If Line.IndexOf("LAST_MODIFIED=") > 0 Then intLastModifiedPos = Line.IndexOf("LAST_MODIFIED=") + 15
                        If Line.IndexOf("ADD_DATE=") > 0 Then intAddDatePos = Line.IndexOf("ADD_DATE=") + 10
                        If Line.IndexOf("LAST_MODIFIED=") > 0 Then intLastModifiedPos = Line.IndexOf("LAST_MODIFIED=") + 15
                        If Line.IndexOf("PERSONAL_TOOLBAR_FOLDER=") > 0 Then intPersonalToolbarPos = Line.IndexOf("PERSONAL_TOOLBAR_FOLDER=") + 25
                        If Line.IndexOf("""" & ">") > 0 Then intNamePos = Line.IndexOf("""" & ">") + 2
                        ' The heading tag runs from the "H" to the first space: in "<DT><H3
                        ' ADD_DATE=", "<H" is at 4, so the tag starts at 5 and ends before the
                        ' space at 7, giving "H3".
                        If hposition > 0 Then strHeadingTag = Line.Substring(hposition, Line.IndexOf(" ", hposition) - hposition)
                        ' Five characters after the opening quote are taken, enough for "true" and
                        ' its closing quote; they pass through RemoveQuotes before the comparison
                        ' with "true".
                        If intPersonalToolbarPos > 0 Then bmData.IsPersonalFolder = HttpUtility.HtmlDecode(RemoveQuotes(Line.Substring(intPersonalToolbarPos, 5)))
                        If String.Compare(bmData.IsPersonalFolder, "true") = 0 Then
                            'NetScape
                            '<DT><H3 ADD_DATE="1173008122" LAST_MODIFIED="1173008122" PERSONAL_TOOLBAR_FOLDER="true">Bookmarks Toolbar</H3>
                            'Firefox
                            '<DT><H3 ADD_DATE="1173011307" LAST_MODIFIED="1173011307" ID="rdf:#$QgcQI2" PERSONAL_TOOLBAR_FOLDER="true">Bookmarks Toolbar
                            If intAddDatePos > 0 Then mobFFBrowser.PersonalToolbarAddDate = HttpUtility.HtmlDecode(Line.Substring(intAddDatePos, 10))
                            ' Dates are read as fixed 10-character values and the ID as 12
                            ' characters, matching the sample lines above; the name drops the last
                            ' five characters of the line, the length of "</H3>".
                            If intLastModifiedPos > 0 Then mobFFBrowser.PersonalToolbarModifiedDate = HttpUtility.HtmlDecode(Line.Substring(intLastModifiedPos, 10))
                            If intIDPos > 0 Then mobFFBrowser.PersonalToolbarID = HttpUtility.HtmlDecode(Line.Substring(intIDPos, 12))
                            If intNamePos > 0 Then mobFFBrowser.PersonalToolbarName = HttpUtility.HtmlDecode(Line.Substring(intNamePos, Line.Length - intNamePos - 5))
                        End If
                        ' The ID value becomes the folder's key in FFBookmarksTree; a heading with
                        ' no ID reads from the start of the line up to its first quote instead.
                        Path = Line.Substring(intIDPos, Line.IndexOf("""", intIDPos) - intIDPos)

                        strFullPath = HttpUtility.HtmlDecode(Line.Substring(intNamePos, Line.IndexOf("</H", intNamePos) - intNamePos))

                        ' Only the first heading seen for a key is recorded; a later heading with
                        ' the same key leaves the earlier name in the tree.
                        If Not mobFFBrowser.FFBookmarksTree.ContainsKey(Path) Then
                            mobFFBrowser.FFBookmarksTree.Add(Path, strFullPath)
                        End If
                        'Headings without an ID share a key: each still opens its folder
                        mstrLastKey = Path
                        mstackFolders.Push(strFullPath)
                    End If
                Case "<!DO"
                    strtagval = "<!DOCTYPE "
                    aposition = Line.IndexOf(strtagval)
                    If aposition <> -1 Then
                        ' The document type is the rest of the line after "<!DOCTYPE ", with the
                        ' closing bracket removed.
                        stroutval = DeleteTrailing(Line.Substring(aposition + strtagval.Length), ">"c)
                        mobFFBrowser.BookmarksDocumentType = stroutval
                    End If
                Case "<!--"
                    'Do nothing to our comments
                Case "<MET"
                    strtagval = "<META "
                    aposition = Line.IndexOf(strtagval)
                    If aposition <> -1 Then
                        stroutval = DeleteTrailing(Line.Substring(aposition + strtagval.Length), ">"c)
                        mobFFBrowser.BookmarksMetaTag = stroutval
                    End If
                Case "</DL"
                    ' Either closing tag pops one folder; on an empty stack nothing happens, so
                    ' extra closing tags raise no error.
                    If mstackFolders.Count > 0 Then mstackFolders.Pop()
                Case "</DT"
                    If mstackFolders.Count > 0 Then mstackFolders.Pop()
                Case "<DD>"
                    ' Everything after "<DD>" is the comment. It goes to the link stored in
                    ' FFBookmarks under the last key, or to the personal toolbar when the last key
                    ' equals its ID; otherwise it is dropped.
                    mstrComments = Line.Substring(4, Line.Length - 4)
                    If mobFFBrowser.FFBookmarks.ContainsKey(mstrLastKey) Then
                        mobFFBrowser.FFBookmarks(mstrLastKey).Comment = mstrComments
                    Else
                        'Check Personal Toolbar object
                        If String.Compare(mobFFBrowser.PersonalToolbarID, mstrLastKey) = 0 Then
                            mobFFBrowser.PersonalToolbarComments = mstrComments
                        End If
                    End If
                Case "<TIT"
                    strtagval = "<TITLE>"
                    aposition = Line.IndexOf(strtagval)
                    If aposition <> -1 Then
                        ' Line.Length minus 15 removes "<TITLE>" (7) and "</TITLE>" (8) when the
                        ' tag starts the line: "<TITLE>Bookmarks</TITLE>" has 24 characters, so 9
                        ' are taken from index 7, giving "Bookmarks".
                        stroutval = Line.Substring(aposition + strtagval.Length, Line.Length - (2 * strtagval.Length + 1))
                        mobFFBrowser.BookmarksPageTitle = stroutval
                    End If
                Case "<H1 "
                    strtagval = "<H1 LAST_MODIFIED="
                    aposition = Line.IndexOf(strtagval)
                    If aposition <> -1 Then
                        ' Skips the 18-character tag text and the opening quote, then takes a
                        ' fixed 10-character value.
                        stroutval = Line.Substring(aposition + strtagval.Length + 1, 10)
                        mobFFBrowser.BookmarksLastModified = stroutval
                    End If
            End Select
            Return bmData
        Catch ex As ArgumentOutOfRangeException
            ' Ignore
        Catch ex As Exception
            Throw ex
        End Try
        ' Reached after a caught ArgumentOutOfRangeException, returning the fields set before the
        ' failure.
        Return bmData
    End Function
End Class
