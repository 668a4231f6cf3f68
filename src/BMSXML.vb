Imports System.Xml

Public Class BMSXML
    ' //////////////////////////////////////////////////////////////////////////
    ' Writes XML Bookmark Manager file that holds all SyncIT Bookmarks.
    ' The file also holds a SequenceNumber value on the <xbel> node.
    ' Also writes a .exclude.xml file contain excluded bookmark paths.
    ' //////////////////////////////////////////////////////////////////////////
    Friend Function Write(ByVal BookmarkSet As Hashtable, ByVal browsertag%) As Boolean
        Dim p As DictionaryEntry
        Dim b As New BMSBookmark
        Dim strBrowser As String = ""
        Dim strXMLPath As String

        gstrStatus = My.Resources.Language.WritingInternalXMLControlFiles

        'Get proper name for browser so we can append it to our controlfile.
        Select Case browsertag
            Case BrowserType.AOL
                strBrowser = "aol"
            Case BrowserType.Firefox
                strBrowser = "firefox"
            Case BrowserType.IE
                strBrowser = "ie"
            Case BrowserType.Mozilla
                strBrowser = "mozilla"
            Case BrowserType.Netscape
                strBrowser = "netscape"
            Case BrowserType.Opera
                strBrowser = "opera"
            Case BrowserType.MasterSet
                strBrowser = "syncit"
        End Select

        Dim XMLHeaders As String = "<?xml version=""1.0"" encoding=""cp1252"" ?>" & vbCrLf & _
            "<!DOCTYPE XBEL PUBLIC" & vbCrLf & _
            """+//IDN python.org//DTD XML Bookmark Exchange Language 1.0//EN//XML""" & vbCrLf & _
            """http://www.python.org/topics/xml/dtds/xbel-1.0.dtd"">" & vbCrLf & _
            "<!-- This is an automatically generated file." & vbCrLf & _
            "It will be read and overwritten." & vbCrLf & _
            "Do Not Edit! -->" & vbCrLf

        ' Get program name with extension.
        Dim strApp As String = Application.ProductName & ".exe"

        ' Now we get path/file for our hashtable.
        Dim strAppPath As String = Application.ExecutablePath. _
            Remove(Application.ExecutablePath.Length - strApp.Length, strApp.Length)
        strXMLPath = modTools.AddTrailing(strAppPath, "\") & modTools.GetLastEmail & "." & strBrowser & ".xml"

        Try
            Dim xmlDoc As New XmlTextWriter(strXMLPath, System.Text.Encoding.UTF8)
            xmlDoc.Formatting = Formatting.Indented
            xmlDoc.Indentation = 1
            xmlDoc.IndentChar = vbTab

            xmlDoc.WriteProcessingInstruction("xml", "version='1.0' encoding='UTF-8'")

            'DTDs here for later use
            xmlDoc.WriteDocType("XBEL", "+//IDN python.org//DTD XML Bookmark Exchange Language 1.0//EN//XML", "http://www.python.org/topics/xml/dtds/xbel-1.0.dtd", Nothing)

            ' Write out a comment with a message.     
            xmlDoc.WriteComment("This is an automatically generated file.  It will be read and overwritten. Do Not Edit!")

            ' Add Root node plus attributes.
            xmlDoc.WriteStartElement("xbel")
            xmlDoc.WriteAttributeString("Version", "1.0")
            xmlDoc.WriteAttributeString("Sequence", gintSequenceNumber)
            xmlDoc.WriteAttributeString("Title", "SyncIT 2.0 Bookmark Control File.")

            ' loop through bms hashtables and create xml file.
            For Each p In BookmarkSet
                If p.Value Is Nothing Then
                Else
                    b = CType(p.Value, BMSBookmark)

                    ' Current HashEntry is an empty Bookmark Object, write folder entry.
                    If b.Name Is Nothing And b.Path Is Nothing And b.URL Is Nothing Then
                        xmlDoc.WriteStartElement("Folder")
                        xmlDoc.WriteElementString("FullPath", p.Key)
                        xmlDoc.WriteEndElement()

                        ' Current HashEntry is a Bookmark Object, write bookmark entry.
                    Else
                        xmlDoc.WriteStartElement("Bookmark")
                        xmlDoc.WriteElementString("Title", b.Name)
                        xmlDoc.WriteElementString("URL", b.URL)
                        xmlDoc.WriteElementString("FullPath", b.Path)
                        xmlDoc.WriteEndElement()
                    End If
                End If
            Next

            xmlDoc.WriteEndElement()                    'inc end of bookmark
            xmlDoc.Close()                              'done with bookmarks
            xmlDoc = Nothing
            Write = True

        Catch err As UnauthorizedAccessException
            ' nop
        Catch ex As Exception                               'Ignore Errors.
            ' nop
        End Try

    End Function

    Friend Function Read(ByVal sNode As String, Optional ByVal browsertag% = BrowserType.MasterSet) As Long
        'Poor Mans PriveTro Control File Reader
        Dim b As New BMSBookmark
        Dim strBrowser As String = ""
        Dim strApp As String
        Dim strAppPath As String
        Dim strXMLPath As String
        Dim strReturn As String = "-1"

        Select Case browsertag
            Case BrowserType.AOL
                strBrowser = "aol"
            Case BrowserType.Firefox
                strBrowser = "firefox"
            Case BrowserType.IE
                strBrowser = "ie"
            Case BrowserType.Mozilla
                strBrowser = "mozilla"
            Case BrowserType.Netscape
                strBrowser = "netscape"
            Case BrowserType.Opera
                strBrowser = "opera"
            Case BrowserType.MasterSet
                strBrowser = "syncit"
        End Select

        ' Get program name with extension.
        strApp = Application.ProductName & ".exe"

        'Get this EXE path and file.
        strAppPath = Application.ExecutablePath.Remove(Application.ExecutablePath.Length - strApp.Length, strApp.Length)
        strXMLPath = modTools.AddTrailing(strAppPath, "\") & modTools.GetLastEmail & "." & strBrowser & ".xml"

        Dim rdr As New XmlTextReader(strXMLPath)
        rdr.XmlResolver = Nothing
        Read = -1

        Try
            rdr.NameTable.Add("xbel")

            While rdr.Read()
                rdr.MoveToContent()
                If rdr.Name.Equals("xbel") Then
                    strReturn = If(rdr.GetAttribute(sNode), "-1")
                    Exit While
                End If
            End While

            Read = CLng(strReturn)
        Catch err As System.IO.FileNotFoundException

        Catch ex As Exception

        Finally
            rdr.Close()
            rdr = Nothing
        End Try

    End Function

    Friend Function WriteExclude(ByVal BookmarkSet As Hashtable) As Boolean
        Dim p As DictionaryEntry
        Dim b As New BMSBookmark
        Dim strApp As String
        Dim strAppPath As String
        Dim strXMLPath As String

        Dim XMLHeaders As String = "<?xml version=""1.0"" encoding=""cp1252"" ?>" & vbCrLf & _
            "<!DOCTYPE XBEL PUBLIC" & vbCrLf & _
            """+//IDN python.org//DTD XML Bookmark Exchange Language 1.0//EN//XML""" & vbCrLf & _
            """http://www.python.org/topics/xml/dtds/xbel-1.0.dtd"">" & vbCrLf & _
            "<!-- This is an automatically generated file." & vbCrLf & _
            "It will be read and overwritten." & vbCrLf & _
            "Do Not Edit! -->" & vbCrLf

        ' Get program name with extension.
        strApp = Application.ProductName & ".exe"

        'Get this EXE path and file.
        strAppPath = Application.ExecutablePath.Remove(Application.ExecutablePath.Length - strApp.Length, strApp.Length)
        strXMLPath = modTools.AddTrailing(strAppPath, "\") & modTools.GetLastEmail & ".exclude.xml"

        Try
            Dim xmlDoc As New XmlTextWriter(strXMLPath, System.Text.Encoding.UTF8)
            xmlDoc.Formatting = Formatting.Indented
            xmlDoc.Indentation = 1
            xmlDoc.IndentChar = vbTab

            xmlDoc.WriteProcessingInstruction("xml", "version='1.0' encoding='UTF-8'")

            'DTDs here for later use
            xmlDoc.WriteDocType("XBEL", "+//IDN python.org//DTD XML Bookmark Exchange Language 1.0//EN//XML", "http://www.python.org/topics/xml/dtds/xbel-1.0.dtd", Nothing)

            ' Write out a comment with a message.     
            xmlDoc.WriteComment("This is an automatically generated file.  It will be read and overwritten. Do Not Edit!")

            ' Add Root node plus attributes.
            xmlDoc.WriteStartElement("xbel")
            xmlDoc.WriteAttributeString("Version", "1.0")
            xmlDoc.WriteAttributeString("Sequence", gintSequenceNumber)
            xmlDoc.WriteAttributeString("Title", "SyncIT 2.0 Bookmark Control File.")

            ' loop through bms hashtables and create xml file.
            For Each p In BookmarkSet
                If p.Value Is Nothing Then
                    xmlDoc.WriteStartElement("Folder")
                    xmlDoc.WriteElementString("FullPath", p.Key)
                    xmlDoc.WriteEndElement()
                Else
                    b = CType(p.Value, BMSBookmark)
                    xmlDoc.WriteStartElement("Bookmark")
                    xmlDoc.WriteElementString("Title", b.Name)
                    xmlDoc.WriteElementString("URL", b.URL)
                    xmlDoc.WriteElementString("FullPath", b.Path)
                    xmlDoc.WriteEndElement()
                End If
            Next

            xmlDoc.WriteEndElement()                   'inc end of bookmark
            xmlDoc.Close()                         'done with bookmarks
            xmlDoc = Nothing

        Catch ex As Exception
            'Ignore Errors.
        End Try

    End Function

    Friend Function ReadExclude() As Boolean
        Dim b As New BMSBookmark
        Dim strApp As String
        Dim strAppPath As String
        Dim strXMLPath As String
        Dim strReturn As String = "-1"

        ' Get program name with extension.
        strApp = Application.ProductName & ".exe"

        'Get this EXE path and file.
        strAppPath = Application.ExecutablePath.Remove(Application.ExecutablePath.Length - strApp.Length, strApp.Length)
        strXMLPath = modTools.AddTrailing(strAppPath, "\") & modTools.GetLastEmail & ".exclude.xml"

        Dim rdr As New XmlTextReader(strXMLPath)
        rdr.XmlResolver = Nothing

        Try

            If IO.File.Exists(strXMLPath) Then
                rdr.NameTable.Add("xbel")
                While rdr.Read()

                    Dim nodeType As XmlNodeType = rdr.NodeType
                    Dim url As String

                    Select Case nodeType
                        Case XmlNodeType.XmlDeclaration
                        Case XmlNodeType.Comment
                        Case XmlNodeType.Attribute
                        Case XmlNodeType.Element
                            If rdr.Name.ToString = "FullPath" Then
                                url = rdr.ReadElementString
                                If Not mobExcludedBookmarks.ContainsKey(url) Then
                                    mobExcludedBookmarks.Add(url, Nothing)
                                End If
                            End If
                        Case XmlNodeType.Entity
                        Case XmlNodeType.Entity
                        Case XmlNodeType.DocumentType
                        Case XmlNodeType.Whitespace
                    End Select
                End While
            End If

            ReadExclude = True
        Catch err As System.IO.FileNotFoundException
            'Ignore Errors
        Catch ex As Exception
            Throw ex
        Finally
            rdr.Close()
            rdr = Nothing
        End Try

    End Function

    Friend Function ReadFFBookmarks(ByVal strPath As String) As Boolean
        Dim b As New BMSBookmark
        Dim blnAdding As Boolean
        Dim pstrTitle As String = ""
        Dim url As String = ""
        Dim rdr As New XmlTextReader(strPath)
        Dim nodeType As XmlNodeType
        Dim results As Boolean

        rdr.XmlResolver = Nothing

        Try
            rdr.NameTable.Add("Bookmarks")
            While rdr.Read()
                Dim strElement As String
                Dim strValue As String
                Dim blnSkip As Boolean

                nodeType = rdr.NodeType
                Select Case nodeType
                    Case XmlNodeType.XmlDeclaration
                        blnSkip = Nothing
                    Case XmlNodeType.Comment
                        strValue = rdr.Value
                        mobFFBrowser.BookmarksComment = strValue
                    Case XmlNodeType.Attribute
                        blnSkip = Nothing
                    Case XmlNodeType.Element
                        strElement = rdr.Name.ToString
                        If strElement = "DL" Then blnAdding = True
                        If strElement = "DT" Then
                            'Only the DT's own text: its nested elements and the next sibling are left to the loop
                            strValue = rdr.ReadString()
                            If blnAdding = True Then
                                pstrTitle &= modTools.AddTrailing(strValue, "\")
                                blnAdding = False
                            Else
                                url = strValue
                            End If
                        End If
                        If strElement = "A" Then
                            strValue = rdr.ReadElementString().ToString()
                        End If
                        If strElement = "H1" Then
                            strValue = rdr.ReadElementString().ToString()
                            mobFFBrowser.BookmarksPageTitle = strValue
                        End If
                        If strElement = "H2" Then
                            strValue = rdr.ReadElementString().ToString()
                        End If
                        If strElement = "H3" Then strValue = rdr.ReadElementString().ToString()
                        If strElement = "DD" Then strValue = rdr.ReadElementString().ToString()
                        If strElement = "TITLE" Then
                            strValue = rdr.ReadElementString().ToString()
                            mobFFBrowser.BookmarksTitle = strValue
                        End If
                    Case XmlNodeType.Entity
                        blnSkip = Nothing
                    Case XmlNodeType.Entity
                        blnSkip = Nothing
                    Case XmlNodeType.DocumentType
                        strValue = rdr.Name
                        mobFFBrowser.BookmarksDocumentType = strValue
                    Case XmlNodeType.Whitespace
                        blnSkip = Nothing
                End Select
            End While
            results = True
        Catch err As System.IO.FileNotFoundException
            'Ignore Errors
        Catch ex As Exception
            'Ignore Errors
        Finally
            rdr.Close()
            rdr = Nothing
        End Try
        Return results
    End Function

End Class
