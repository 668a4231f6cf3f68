''' <summary>
''' Builds a WinForms context menu of owner-drawn BMSMenuItem entries from the nodes of the TreeView
''' set through Datasource. LoadAllMenuNodes clears the menu and passes the children of each
''' top-level node that has children to the recursive LoadMenuNodes. It follows each such group with
''' a separator and ends with one item for the root address read from the registry. The
''' InSubscriptions field is state shared by the two methods, and it marks every group after the
''' first as subscriptions. Bookmark items open their URL through MenuItemClick, and popping up or
''' disposing the menu reapplies working-memory limits.
''' </summary>
Public Class BMSContextMenu
    Inherits System.Windows.Forms.ContextMenu

    ''' <summary>
    ''' Scratch field for the separators and the final root item. Because it is WithEvents, Handles
    ''' wires MenuItemClick to whichever item it holds last, which after LoadAllMenuNodes is the
    ''' root item. Bookmark items get the same handler through their constructor instead.
    ''' </summary>
    Private WithEvents mMenuItem As BMSMenuItem
    Dim BookmarkNode As PriveTro.BMSBookmark
    ''' <summary>
    ''' Starts as an empty tree, so LoadAllMenuNodes yields only the root item until Datasource is
    ''' assigned.
    ''' </summary>
    Dim mTreeView As New TreeView
    ''' <summary>
    ''' Read by LoadMenuNodes for every item it builds. LoadAllMenuNodes sets it after the first
    ''' group and clears it before returning.
    ''' </summary>
    Dim InSubscriptions As Boolean = False

    ''' <summary>
    ''' Assigning a tree does not rebuild the menu; LoadAllMenuNodes must be called afterwards.
    ''' </summary>
    Public Property Datasource() As TreeView
        Get
            Return mTreeView
        End Get
        Set(ByVal Value As TreeView)
            mTreeView = Value
        End Set
    End Property
    ''' <summary>
    ''' Opens the clicked item's URL, then validates the same address through BMSWebRequest with
    ''' False as its second argument. Any exception is passed back to the caller.
    ''' </summary>
    Private Sub MenuItemClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mMenuItem.Click
        ' This local shadows the WithEvents field, so the field keeps the item it already holds.
        Dim mMenuItem As BMSMenuItem = CType(sender, BMSMenuItem)
        Try
            PriveTro.OpenDocument(mMenuItem.URL)
            Dim mSite As New BMSWebRequest
            mSite.ValidateSite(mMenuItem.URL, False)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub
    'loop through menunodes and create context menu items
    Friend Sub LoadAllMenuNodes()
        ' Publishes a status text through the shared gstrStatus before the rebuild starts.
        gstrStatus = My.Resources.Language.PopulatingBookmarkTree
        Try
            'clean out existing entries
            MyBase.MenuItems.Clear()
            ' Only top-level nodes with children produce entries, and their own text never
            ' appears: their children go straight into the root menu. Childless top-level nodes
            ' are skipped.
            For Each mNode As TreeNode In mTreeView.Nodes
                If mNode.Nodes.Count > 0 Then
                    LoadMenuNodes(mNode.Nodes, MyBase.MenuItems)
                    ' BMSMenuItem treats the text "-" as a separator, giving it a 12-pixel height
                    ' and a drawn line instead of text.
                    mMenuItem = New BMSMenuItem("-")
                    MyBase.MenuItems.Add(mMenuItem)
                    ' Set after the first group, so the second and later groups are built as
                    ' subscription items.
                    InSubscriptions = True
                End If
            Next
            ' Cleared so that the next rebuild again treats the first group as ordinary bookmarks.
            InSubscriptions = False
            mMenuItem = New BMSMenuItem("PriveTro Website")
            ' The root address comes from the registry value "Root", with one trailing slash
            ' removed.
            mMenuItem.URL = DeleteTrailing(CStr(GetRegistryKey("Root")), CChar("/"))
            If mMenuItem.URL.IndexOf("www") > -1 Then mMenuItem.URL = "http://" & mMenuItem.URL.Substring(mMenuItem.URL.IndexOf("www"))
            ' The icon file is named after the server root and looked up in an Icons folder under
            ' the current directory. LoadMenuNodes uses the same scheme for each bookmark.
            Dim strIconPath As String = AddTrailing(Environment.CurrentDirectory, CType("\", Char)) & "Icons\" & DeleteTrailing(GetServerRoot(mMenuItem.URL), CType("/", Char)) & ".ico"
            ' A missing file, or an icon that fails to load, leaves the item without an icon; load
            ' errors are swallowed.
            If System.IO.File.Exists(strIconPath) Then
                Try
                    Dim SmallIcon As New System.Drawing.Size
                    SmallIcon.Height = 16
                    SmallIcon.Width = 16
                    Try
                        ' Passing a 16 by 16 size makes the Icon constructor pick the closest
                        ' image stored in the file.
                        Dim mIcon As New System.Drawing.Icon(strIconPath, SmallIcon)
                        mMenuItem.Icon = mIcon
                    Catch ex As Exception
                    End Try
                Catch ex1 As Exception
                End Try
            End If
            ' The root item is always appended last, even when the tree is empty.
            MyBase.MenuItems.Add(mMenuItem)

        Catch ex As Exception
            Throw ex
        End Try
    End Sub
    'recursive function to load all menu node items
    Private Function LoadMenuNodes(ByVal Nodes As TreeNodeCollection, ByVal Items As Menu.MenuItemCollection) As Boolean
        ' Per-column counts of bookmark and folder items. Their sum is compared with intTotalItems
        ' to decide where a new column starts.
        Dim intFolderCount, intBookmarkCount As Integer
        'get screen height
        Dim scrHeight As Integer = CType(My.Computer.Screen.WorkingArea.Height / SystemInformation.MenuHeight, System.Int32)
        'get default browser
        GetDefaultBrowser()
        'to display in columns
        Dim intColumns As Integer = CType(Math.Round(Nodes.Count / scrHeight, 1, MidpointRounding.ToEven) + 1, System.Int32)
        ' scrHeight is how many menu rows fit the working area. intColumns is Nodes.Count divided
        ' by that, rounded to one decimal, plus one, then rounded to a whole number. With a
        ' 1040-pixel height and 20-pixel rows, scrHeight is 52; 30 nodes give 0.6 plus 1, which
        ' rounds to 2 columns, while 10 nodes give 1.2, which rounds to 1. scrWidth is the
        ' character limit for names: a 1920-pixel width divided by a 9-point font times 2 columns
        ' gives 107.
        Dim scrWidth As Integer = CType(My.Computer.Screen.WorkingArea.Width / (SystemInformation.MenuFont.Size * intColumns), System.Int32)
        'if columns enabled then size smaller...like Word does when you use columns
        If scrWidth > 150 Then
            ' Display names are never allowed more than 150 characters.
            scrWidth = 150
        End If
        ' The lower bound is 15 characters when columns are shown and 30 otherwise.
        If GetCheckState("ShowColumns") = CheckState.Checked Then
            If scrWidth < 15 Then
                scrWidth = 15
            End If
        Else
            If scrWidth < 30 Then
                scrWidth = 30
            End If
        End If

        ' A Static local keeps its value across calls on the same menu. Only the first
        ' LoadMenuNodes call, for the first group of the first build, adds six to its per-column
        ' budget.
        Static NoTitle As Boolean = True
        Dim intTotalItems As Integer
        If NoTitle Then
            NoTitle = False
            ' For example, 40 nodes in 2 columns give (40 + 6) / 2 = 23 items per column on the
            ' first call and 20 on every later call.
            intTotalItems = CType(((Nodes.Count + 6) / intColumns), Integer)
        Else
            intTotalItems = CType(Nodes.Count / intColumns, Integer)
        End If
        'add, recurse if nessesary
        Try
            ' A node whose Tag is set becomes a bookmark item; a node without a Tag becomes a
            ' folder item labelled with the node text.
            For Each mNode As TreeNode In Nodes
                Dim mMenuItem As BMSMenuItem
                Dim DisplayName As String
                Dim mBookmark As BMSBookmark
                ' A fresh BMSBookmark is used when the Tag holds another type. The mismatch is
                ' logged as a warning, and the item is still built from the fresh object.
                mBookmark = New BMSBookmark
                If Not mNode.Tag Is Nothing Then
                    If TypeOf mNode.Tag Is BMSBookmark Then
                        mBookmark = CType(mNode.Tag, BMSBookmark)
                    Else
                        LogIT(My.Resources.Language.CannotProperlyCast & " " & mNode.Text & "URL:" & mNode.Tag.ToString, EventLogEntryType.Warning)
                    End If
                    ' Long names are cut to scrWidth - 3 characters followed by "... ". With
                    ' scrWidth 30, a 40-character name keeps its first 27 characters. The
                    ' 15-character floor keeps the cut length positive.
                    If mBookmark.Name.Length >= scrWidth Then
                        DisplayName = mBookmark.Name.Substring(0, scrWidth - 3) & "... "
                    Else
                        DisplayName = mBookmark.Name
                    End If
                    intBookmarkCount += 1
                    ' Bookmark items get MenuItemClick through the constructor delegate, so a
                    ' click opens the URL stored on the next line.
                    mMenuItem = New BMSMenuItem(DisplayName, AddressOf MenuItemClick)

                    mMenuItem.URL = mBookmark.URL
                    ' The server root, without its trailing slash, names the icon file, as for the
                    ' root item in LoadAllMenuNodes.
                    Dim Server As String = DeleteTrailing(GetServerRoot(mBookmark.URL), CChar("/"))
                    Dim mIconPath As String = AddTrailing(Environment.CurrentDirectory, CType("\", Char)) & "Icons\" & Server & ".ico"
                    If System.IO.File.Exists(mIconPath) Then
                        Try
                            Dim SmallIcon As New System.Drawing.Size
                            SmallIcon.Height = 16
                            SmallIcon.Width = 16
                            Try
                                Dim mIcon As New System.Drawing.Icon(mIconPath, SmallIcon)
                                mMenuItem.Icon = mIcon
                            Catch ex1 As System.IO.IOException
                            Catch ex2 As ArgumentException
                            Catch ex3 As Exception
                            End Try
                        Catch ex As Exception
                        End Try
                    End If
                Else
                    ' Folders count toward the column budget too, but they get no click handler
                    ' and no name truncation.
                    intFolderCount += 1
                    mMenuItem = New BMSMenuItem(mNode.Text)
                End If
                'fill in with extra info
                If InSubscriptions Then
                    ' BMSMenuItem.Draw reads this flag to give folder entries the subscription
                    ' icons.
                    mMenuItem.IsSubscription = True
                    ' Nodes reaching this point are always children of another node, so Parent is
                    ' set. Only direct children of a node titled "Subscriptions" get a banner.
                    If mNode.Parent.Text.Equals("Subscriptions") Then
                        Dim mySubscription As New mSubscription
                        ' Linear scan of the global subscription list by name. Each match with an
                        ' existing banner file loads that file as a Bitmap, so a later match
                        ' overwrites an earlier one; load errors are swallowed.
                        For i As Integer = 0 To (garrSubscriptionIDs.Count - 1)
                            mySubscription = CType(garrSubscriptionIDs.Item(i), mSubscription)
                            If mySubscription.Name.Equals(mNode.Text) Then
                                Dim tBanner As String = mySubscription.Banner
                                If System.IO.File.Exists(tBanner) Then
                                    Try
                                        Try
                                            Dim BannerImage As New System.Drawing.Bitmap(tBanner)
                                            mMenuItem.Banner = BannerImage
                                        Catch ex As Exception
                                        End Try
                                    Catch ex1 As Exception
                                    End Try
                                End If
                            End If
                        Next
                    End If
                Else
                    mMenuItem.IsSubscription = False
                End If
                'add the menu item
                Items.Add(mMenuItem)
                ' When the item just added pushes the count past intTotalItems, the counters
                ' restart. If columns are enabled, BarBreak then makes this item the top of a new
                ' column; with a budget of 20, the 21st item opens column two.
                If (intFolderCount + intBookmarkCount) > intTotalItems Then
                    'reset counters for next column
                    intFolderCount = 0
                    intBookmarkCount = 0
                    'get setting if user wants to display in columns
                    If GetCheckState("ShowColumns") = CheckState.Checked Then
                        mMenuItem.BarBreak = True
                    End If
                End If
                'recurse if nessesary
                If mNode.Nodes.Count > 0 Then
                    ' Children go into this item's submenu. Each level recomputes its own column
                    ' layout and width limit from its own node count.
                    LoadMenuNodes(mNode.Nodes, mMenuItem.MenuItems)
                End If
            Next
        Catch ex As InvalidCastException
            ' Failures are logged rather than thrown, so the items added so far stay in place. The
            ' Boolean result is never assigned, and the shown callers ignore it.
            LogIT(ex.ToString, EventLogEntryType.Warning)
        Catch ex1 As Exception
            LogIT(ex1.ToString, EventLogEntryType.Warning)
        End Try
    End Function
    ''' <summary>
    ''' Copies the image into a new Bitmap and wraps that bitmap's icon handle as an Icon.
    ''' </summary>
    Public Shared Function ImageToIcon(ByVal value As System.Drawing.Image) As System.Drawing.Icon
        Return Icon.FromHandle(New Bitmap(value).GetHicon())
    End Function
    ''' <summary>
    ''' Each time the menu pops up, working-memory limits are reapplied from the global maximum and
    ''' minimum.
    ''' </summary>
    Protected Overrides Sub OnPopup(ByVal e As EventArgs)
        'free up memory
        SetWorkingMemory(glngMaxMemory, glngMinMemory)
    End Sub
    ''' <summary>
    ''' Applies the same working-memory limits when the menu is disposed.
    ''' </summary>
    Private Sub BMSContextMenu_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Disposed
        'Free up memory
        SetWorkingMemory(glngMaxMemory, glngMinMemory)
    End Sub
    Private WM_KEYDOWN As Integer = &H100
    Private components As System.ComponentModel.IContainer
    Private WM_KEYUP As Integer = &H101
End Class
