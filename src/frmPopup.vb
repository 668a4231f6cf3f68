' Drives a fading bookmark popup. LoadAllNodes builds a sorted tree with a Favorites root from
' mobBookmarks and, when there are subscriptions, a Subscriptions root from
' mobServerSubscriptions; UpdateSearchTree later applies mobAddBookmarks and mobDeleteBookmarks to
' that tree. Each bookmark's Path is split on backslashes and handed to CreateNodes, which walks
' or creates one folder node per segment and reads the bookmark itself from the shared field
' BookmarkNode, so that field must be set before every call. Bookmark nodes are named Path\ + Name
' + URL, the same key mobBookmarks uses in rename and delete, and GetNodeByKey and NodeExist look
' nodes up by that name. Opacity is animated by TmrPopup from mintFrmState, mdblFrmTransparency
' and mdblDeltaTransparency, which the closing handler, TmrDisplay's timeout and ResetTimer each
' rewrite.
Option Strict On
Option Explicit On

Imports System.Drawing.Image
Imports System.Threading
Imports Microsoft.Win32
Imports System.Web

Partial Public Class frmPopup

    ''' <summary>
    ''' The bookmark being placed in the tree. CreateNodes and AddBookmark read it instead of taking
    ''' it as a parameter, and GetIconIndex falls back to its URL for a node without a Tag, so
    ''' callers assign it before building each node.
    ''' </summary>
    Private BookmarkNode As New BMSBookmark
    ''' <summary>
    ''' Text colour for the root nodes and for nodes added by AddBookmark. LoadAllNodes reads it
    ''' from GetPopupForeColor, and AddBookmark reuses the value loaded last.
    ''' </summary>
    Private oForeColor As New Color
    ''' <summary>
    ''' Opacity the fade is stepping through. TmrPopup adds or subtracts mdblDeltaTransparency and
    ''' copies the result to Me.Opacity.
    ''' </summary>
    Private mdblFrmTransparency As Double
    ''' <summary>
    ''' Step per TmrPopup tick. Each phase rewrites it: 0.5 while opening, 0.8 when a close is
    ''' requested and 0.02 after the display timeout, so the initial 0.05 only matters until one of
    ''' those runs.
    ''' </summary>
    Private mdblDeltaTransparency As Double = 0.05
    Private mintFrmState As Integer
    ''' <summary>
    ''' mFolderClosedImage, mFolderOpenImage and mBookmarkImage hold BrowserCustomImage positions
    ''' chosen from gintDefaultBrowser. LoadAllNodes switches the two folder values to the
    ''' subscription images before building the Subscriptions root. They stay that way until the
    ''' next LoadAllNodes or AddBookmark chooses again.
    ''' </summary>
    Private mFolderClosedImage As Integer
    Private mFolderOpenImage As Integer
    Private mBookmarkImage As Integer
    Private mMaxNodeLength As Integer
    ''' <summary>
    ''' Set by mnuDelete_Click. The next Enter key-up in the tree clears it instead of opening the
    ''' selected node, so an Enter that may reach the tree right after the delete confirmation
    ''' doesn't open whichever node became selected.
    ''' </summary>
    Private mblnInDelete As Boolean = False
    ''' <summary>
    ''' True from the close request until the form is shown again. While it is set, ResetTimer does
    ''' nothing, so pointer activity cannot stop the fade-out that frmPopup_Closing started.
    ''' </summary>
    Private mCloseRequested As Boolean
    ''' <summary>
    ''' Prefix put in front of bookmark labels while the tree sorts. It is Shared, so every frmPopup
    ''' instance uses the value that SetSortAsc or SetSortDesc set last.
    ''' </summary>
    Private Shared chrSortCode As Char
    ''' <summary>
    ''' Comparer for LVSearch. LVSearch_ColumnClick changes its SortColumn and Order and then calls
    ''' LVSearch.Sort.
    ''' </summary>
    Private lvwColumnSorter As ListViewColumnSorter
    Private mUri As System.Uri
    ''' <summary>
    ''' Declared WithEvents so its IconDownloadComplete and ValidateComplete events reach the
    ''' handlers below.
    ''' </summary>
    Friend WithEvents ValidateLink As New BMSWebRequest
    Private nCurrentScanNode As System.Windows.Forms.TreeNode

    Private Enum IconImage
        Download            '0
        Green               '1
        Waiting             '2
        Err                  '3
        Retry               '4
        RetryW              '5
        Stale               '6
        Upload              '7
        Folder              '8
        Fopen               '9
    End Enum

    ''' <summary>
    ''' Positions in tvPopup.ContextMenuStrip.Items that tvPopup_MouseDown enables or disables.
    ''' Positions 1, 3, 6 and 11 are not named here, so inserting, removing or reordering menu items
    ''' has to be mirrored in these values.
    ''' </summary>
    Private Enum MenuItems
        [Open] = 0
        Validate = 2
        Rename = 4
        Delete = 5
        Properties = 7
        WhoIs = 8
        IArchive = 9
        BrowseSimilar = 10
        ResetWindow = 12
        CollapseAll = 13
        ExpandAll = 14
    End Enum

    ''' <summary>
    ''' The current state is stored in the Integer mintFrmState, whose default 0 is Opening.
    ''' </summary>
    Private Enum FrmState
        Opening
        Closing
    End Enum

    ''' <summary>
    ''' Values are used directly as node ImageIndex values. Blank is 0, and each browser has a
    ''' closed folder, open folder and bookmark image in that order, IE at 1 to 3 through OP at 13
    ''' to 15. The subscription folders are 16 and 17. The tree's image list must hold its images in
    ''' this order.
    ''' </summary>
    Private Enum BrowserCustomImage
        Blank
        IEFolderClosed
        IEFolderOpen
        IEBookmark
        FFFolderClosed
        FFFolderOpen
        FFBookmark
        NSFolderClosed
        NSFolderOpen
        NSBookmark
        MZFolderClosed
        MZFolderOpen
        MZBookmark
        OPFolderClosed
        OPFolderOpen
        OPBookmark
        SubClosed
        SubOpen
    End Enum

    ''' <summary>
    ''' The UI culture is set from the registry's Language value before InitializeComponent. That
    ''' way the form's localised resources and later My.Resources.Language strings are read in that
    ''' language.
    ''' </summary>
    Public Sub New()
        System.Threading.Thread.CurrentThread.CurrentUICulture = New System.Globalization.CultureInfo(CStr(GetRegistryKey("Language")))
        InitializeComponent()
        ' The sorter is attached before any search fills LVSearch, so column clicks have a
        ' comparer to change.
        lvwColumnSorter = New ListViewColumnSorter
        Me.LVSearch.ListViewItemSorter = lvwColumnSorter
    End Sub

    ''' <summary>
    ''' SetSortAsc and SetSortDesc only choose the prefix character. Labels prefixed earlier keep
    ''' the old character, and RemoveSortCode strips only the current one, so switching between
    ''' adding a prefix and removing it leaves old prefixes in the labels.
    ''' </summary>
    Public Sub SetSortAsc()
        chrSortCode = ChrW(63743)
    End Sub

    Public Sub SetSortDesc()
        chrSortCode = ChrW(10)
    End Sub

    ''' <summary>
    ''' The form loads fully transparent so TmrPopup can fade it in. The lower search-results panel
    ''' starts collapsed until a search opens it.
    ''' </summary>
    Private Sub frmPopup_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Me.Opacity = 0.0
        Me.LVSearch.Cursor = Cursors.Arrow
        Me.SplitContainer.Panel2Collapsed = True
        SetWorkingMemory(glngMaxMemory, modMain.glngMinMemory)
    End Sub

    ''' <summary>
    ''' Re-reads the Language registry value for the current thread. This affects resources read
    ''' afterwards, such as status and message strings, but not text already set on the controls.
    ''' </summary>
    Friend Sub UpdateUICulture()
        System.Threading.Thread.CurrentThread.CurrentUICulture = New System.Globalization.CultureInfo(CStr(GetRegistryKey("Language")))
    End Sub

    ''' <summary>
    ''' Sizes the form to show the first level of the tree without scrolling and docks it in the
    ''' bottom-right corner of the primary screen's working area. GetNodeCount(False) counts direct
    ''' children only, so the row count is Favorites' children, plus the root nodes, plus
    ''' Subscriptions' children. For example, 12 + 2 + 3 = 17 rows at an ItemHeight of 16 gives 272
    ''' pixels, before the scroll bar, caption, menu, tree offset and Panel1MinSize are added.
    ''' </summary>
    Friend Sub SetInitialSize()
        Dim ScreenWidth As Integer
        Dim ScreenHeight As Integer
        ' An empty tree makes Nodes(0) throw before anything is set. The exception is swallowed,
        ' so the form keeps its size.
        Try
            If Not Me.tvPopup Is Nothing AndAlso Not Me.tvPopup.Nodes Is Nothing Then
                Dim inodes As Integer = Me.tvPopup.Nodes(0).GetNodeCount(False) + Me.tvPopup.GetNodeCount(False)
                If Me.tvPopup.Nodes.Count > 1 Then inodes += Me.tvPopup.Nodes(1).Nodes.Count
                Dim TotalItemHeight As Integer = inodes * Me.tvPopup.ItemHeight

                Me.Height = TotalItemHeight + SystemInformation.HorizontalScrollBarHeight + SystemInformation.CaptionHeight + SystemInformation.MenuHeight + Me.tvPopup.Top + Me.SplitContainer.Panel1MinSize

                Me.Width = 350
                ' X and Y line the form's far corner up with the working area's far corner. A form
                ' larger than the area is pinned at 0 instead of being pushed off the top or left.
                ScreenWidth = System.Windows.Forms.Screen.PrimaryScreen.WorkingArea.Width - Me.Width
                ScreenHeight = System.Windows.Forms.Screen.PrimaryScreen.WorkingArea.Height - Me.Height
                If ScreenWidth < 0 Then ScreenWidth = 0
                If ScreenHeight < 0 Then ScreenHeight = 0

                ' The height is capped after Y was computed, so an oversized form ends up at Y = 0
                ' with exactly the working-area height.
                If Me.Height > Screen.PrimaryScreen.WorkingArea.Height Then
                    Me.Height = Screen.PrimaryScreen.WorkingArea.Height
                End If
                Me.SetBounds(ScreenWidth, ScreenHeight, Me.Width, Me.Height)
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Lays the controls out by hand on every resize. gbTop is a 55-pixel strip at y = 1, and
    ''' tvPopup and gbSearch both start at y = 60 below it. Widths and heights subtract the frame
    ''' border, the 3-D border on both sides and, for height, the caption, so the tree fills what
    ''' remains of the client area.
    ''' </summary>
    Private Sub frmPopup_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Resize
        Dim horBorder, vertBorder, capHeight, totWidth, totHeight, spacingWidth As Integer
        spacingWidth = 0
        totHeight = 0

        ' Get the width of the vertical borders, and height of horizontal 
        ' borders and caption.
        vertBorder = SystemInformation.FrameBorderSize.Width
        horBorder = SystemInformation.FrameBorderSize.Height
        capHeight = SystemInformation.CaptionHeight

        ' Get the width of the Form border in three-dimensions that would
        ' normally be drawn inside the sizing border.
        totWidth = (2 * SystemInformation.Border3DSize.Width)
        totHeight = (2 * SystemInformation.Border3DSize.Height)

        ' Make the TreeView fill the client area of the Form.

        Me.tvPopup.SetBounds(0, 60, _
            Me.Width - (totWidth) - Me.tvPopup.Left - (vertBorder), _
            Me.Height - (capHeight) - (totHeight) - Me.tvPopup.Top - horBorder)

        ' gbSearch takes the same area, inset by 5 pixels on each side and shortened by gbTop's
        ' height plus 5.
        Me.gbSearch.SetBounds(5, 60, _
            Me.Width - (totWidth) - Me.tvPopup.Left - (vertBorder) - 10, _
            Me.Height - (capHeight) - (totHeight) - Me.tvPopup.Top - horBorder - Me.gbTop.Height - 5)

        Me.gbTop.SetBounds(5, 1, _
           Me.Width - (totWidth) - Me.tvPopup.Left - (vertBorder) - 10, _
           55)
    End Sub

    ''' <summary>
    ''' Recomputes the height the same way as SetInitialSize, but counts the search panel's
    ''' Panel2MinSize only while that panel is open. With reposition False, which is how the search
    ''' handlers call it, the form keeps its current Left, Top and Width, and only its height
    ''' changes.
    ''' </summary>
    Private Sub ResizePopup(Optional ByVal reposition As Boolean = False)
        Dim totnodes As Integer
        If Not Me.tvPopup.Nodes(0) Is Nothing Then
            totnodes = Me.tvPopup.Nodes(0).GetNodeCount(False) + Me.tvPopup.GetNodeCount(False)
        End If
        If Me.tvPopup.Nodes.Count > 1 Then totnodes += Me.tvPopup.Nodes(1).Nodes.Count

        Dim spacingheight2 As Integer
        If Not Me.SplitContainer.Panel2Collapsed Then
            spacingheight2 = Me.SplitContainer.Panel2MinSize
        Else
            spacingheight2 = 0
        End If

        Dim TotalItemHeight As Integer = totnodes * Me.tvPopup.ItemHeight
        Me.Height = TotalItemHeight + SystemInformation.HorizontalScrollBarHeight + SystemInformation.CaptionHeight + SystemInformation.MenuHeight + Me.tvPopup.Top + spacingheight2

        Dim ScreenX As Integer = System.Windows.Forms.Screen.PrimaryScreen.WorkingArea.Width - Me.Width
        Dim ScreenY As Integer = System.Windows.Forms.Screen.PrimaryScreen.WorkingArea.Height - Me.Height
        If ScreenX < 0 Then ScreenX = 0
        If ScreenY < 0 Then ScreenY = 0

        If Me.Height > System.Windows.Forms.Screen.PrimaryScreen.WorkingArea.Height Then
            Me.Height = System.Windows.Forms.Screen.PrimaryScreen.WorkingArea.Height
        End If
        If reposition Then
            Me.SetBounds(ScreenX, ScreenY, Me.Width, Me.Height)
        Else
            Me.SetBounds(Me.Left, Me.Top, Me.Width, Me.Height)
        End If
    End Sub

    ''' <summary>
    ''' Rebuilds the whole tree from mobBookmarks and mobServerSubscriptions while the form is
    ''' hidden, reporting progress through gstrStatus. Exceptions are rethrown to the caller, and
    ''' the tree may be partly built at that point.
    ''' </summary>
    Friend Sub LoadAllNodes()
        If Me.Visible Then Me.Hide()
        Dim dict As DictionaryEntry
        Dim key As String = ""
        Dim uri As System.Uri
        Dim root As System.Windows.Forms.TreeNode
        Dim sngPercent As Double
        Dim strName As String = ""
        Dim strURL As String = ""
        Dim strPath As String = ""
        Dim strURI As String = ""
        Dim arrLevel As New ArrayList
        Dim intCount As Integer, intCtr As Integer
        gstrStatus = My.Resources.Language.PopulatingBookmarkTree
        ' GetDefaultBrowser fills gintDefaultBrowser, which picks the image set. A value outside
        ' the five cases keeps the images chosen earlier.
        GetDefaultBrowser()

        Try
            Select Case gintDefaultBrowser
                Case BrowserType.IE
                    mFolderClosedImage = BrowserCustomImage.IEFolderClosed
                    mFolderOpenImage = BrowserCustomImage.IEFolderOpen
                    mBookmarkImage = BrowserCustomImage.IEBookmark
                Case BrowserType.Mozilla
                    mFolderClosedImage = BrowserCustomImage.MZFolderClosed
                    mFolderOpenImage = BrowserCustomImage.MZFolderOpen
                    mBookmarkImage = BrowserCustomImage.MZBookmark
                Case BrowserType.Netscape
                    mFolderClosedImage = BrowserCustomImage.NSFolderClosed
                    mFolderOpenImage = BrowserCustomImage.NSFolderOpen
                    mBookmarkImage = BrowserCustomImage.NSBookmark
                Case BrowserType.Opera
                    mFolderClosedImage = BrowserCustomImage.OPFolderClosed
                    mFolderOpenImage = BrowserCustomImage.OPFolderOpen
                    mBookmarkImage = BrowserCustomImage.OPBookmark
                Case BrowserType.Firefox
                    mFolderClosedImage = BrowserCustomImage.FFFolderClosed
                    mFolderOpenImage = BrowserCustomImage.FFFolderOpen
                    mBookmarkImage = BrowserCustomImage.FFBookmark
            End Select
            oForeColor = GetPopupForeColor()

            ' The tree is cleared and Sorted is set before any node is added, so nodes are placed
            ' in order as they are inserted. Bookmark labels carry the chrSortCode prefix during
            ' insertion, so they order by that character against folder labels. RemoveSortCode
            ' strips the prefix once everything is in.
            Me.tvPopup.Nodes.Clear()
            tvPopup.Sorted = True
            root = Me.tvPopup.Nodes.Add("Favorites")
            root.Name = "Favorites"
            root.ImageIndex = mFolderClosedImage
            root.SelectedImageIndex = mFolderOpenImage
            root.ForeColor = oForeColor

            ' Progress is the truncated percentage of entries processed: entry 37 of 250 gives
            ' Int(14.8) = 14. An empty collection skips the loop, so the division by a zero count
            ' never runs.
            intCount = mobBookmarks.Count
            intCtr = 1
            For Each dict In mobBookmarks
                sngPercent = Int(intCtr / intCount * 100)
                gstrStatus = My.Resources.Language.PopulatingBookmarkSearchTree & " (" & CStr(sngPercent) & "%)"
                intCtr += 1
                ' An entry with no value sets strPath to Nothing, which skips it below.
                If dict.Value Is Nothing Then
                    strPath = Nothing
                Else
                    BookmarkNode = CType(dict.Value, BMSBookmark)
                    strName = BookmarkNode.Name
                    strURL = BookmarkNode.URL
                    strPath = BookmarkNode.Path
                End If

                If Not strPath Is Nothing Then
                    If Me.tvPopup.Nodes.Count > 0 Then
                        arrLevel.Clear()
                        ' A path of a single backslash becomes one empty segment, which
                        ' CreateNodes places directly under the root. Otherwise Tech\News splits
                        ' into Tech and News, giving folder nodes Favorites\Tech and
                        ' Favorites\Tech\News with the bookmark under the last one.
                        If strPath.Equals("\") Then
                            arrLevel.Add("")
                        Else
                            arrLevel.AddRange(strPath.Split(CChar("\")))
                        End If
                        ' Each bookmark is inserted inside its own BeginUpdate/EndUpdate pair,
                        ' which suppresses repainting while CreateNodes adds its folders.
                        Me.tvPopup.BeginUpdate()
                        CreateNodes(root, arrLevel)
                        Me.tvPopup.EndUpdate()
                    Else
                        ' no bookmark folders present
                    End If
                End If
            Next

            ' The Subscriptions root exists only when there are subscriptions. From here on, the
            ' shared folder-image fields hold the subscription images instead of the browser's.
            If mobServerSubscriptions.Count > 0 Then
                mFolderClosedImage = BrowserCustomImage.SubClosed
                mFolderOpenImage = BrowserCustomImage.SubOpen

                ' With the tree sorted, Subscriptions lands after Favorites. This is why the
                ' sizing, search and reset code treat Nodes(0) as Favorites and Nodes(1) as
                ' Subscriptions.
                Dim subroot As System.Windows.Forms.TreeNode = Me.tvPopup.Nodes.Add("Subscriptions")
                subroot.Name = "Subscriptions"
                subroot.ImageIndex = mFolderClosedImage
                subroot.SelectedImageIndex = mFolderOpenImage
                subroot.ForeColor = oForeColor

                intCount = mobServerSubscriptions.Count
                intCtr = 1
                For Each dict In mobServerSubscriptions
                    sngPercent = Int(intCtr / intCount * 100)
                    gstrStatus = My.Resources.Language.PopulatingSubscriptions & " (" & CStr(sngPercent) & "%)"
                    intCtr += 1
                    If dict.Value Is Nothing Then
                    Else
                        BookmarkNode = CType(dict.Value, BMSBookmark)
                        strName = BookmarkNode.Name
                        strURL = BookmarkNode.URL
                        strPath = BookmarkNode.Path
                    End If

                    If Not strPath Is Nothing Then
                        If Me.tvPopup.Nodes.Count > 0 Then
                            arrLevel.Clear()
                            If strPath.Equals("\") Then
                                arrLevel.Add("")
                            Else
                                arrLevel.AddRange(strPath.Split(CChar("\")))
                            End If
                            Me.tvPopup.BeginUpdate()
                            CreateNodes(subroot, arrLevel)
                            Me.tvPopup.EndUpdate()
                        Else
                            ' no bookmark folders present
                        End If
                    End If
                Next
            End If

            ' Strips the prefix from every label now that insertion order is settled.
            RemoveSortCode(Me.tvPopup.Nodes)


            ' Only the root levels are expanded; deeper folders stay collapsed.
            Me.tvPopup.Nodes(0).Expand()
            If Me.tvPopup.Nodes.Count > 1 Then Me.tvPopup.Nodes(1).Expand()
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Returns the ImageList1 index of a bookmark node's site icon, or -1 when none is available.
    ''' The key is GetServerRoot of the bookmark's URL without its trailing slash; a node without a
    ''' Tag uses the shared BookmarkNode instead. A key already at a positive index is returned
    ''' directly. Otherwise Icons\&lt;key&gt;.ico under the current directory is loaded and added
    ''' under that key.
    ''' </summary>
    Function GetIconIndex(ByVal node As System.Windows.Forms.TreeNode) As Integer
        Dim icon As System.Drawing.Icon
        Dim sPath As String = ""
        Dim strName As String = ""
        Dim NodeBookmark As BMSBookmark
        Try
            NodeBookmark = CType(node.Tag, BMSBookmark)
            If Not NodeBookmark Is Nothing Then
                strName = DeleteTrailing(GetServerRoot(NodeBookmark.URL), "/"c)
            Else
                strName = DeleteTrailing(GetServerRoot(BookmarkNode.URL), "/"c)
            End If
            sPath = AddTrailing(Environment.CurrentDirectory, "\"c) & "Icons\" & strName & ".ico"

            If Me.ImageList1.Images.IndexOfKey(strName) > 0 Then
                Return Me.ImageList1.Images.IndexOfKey(strName)
            End If

            ' A file that cannot be loaded as an icon is deleted, so later calls return -1 at the
            ' File.Exists check instead of failing again. -1 is returned whether or not the delete
            ' succeeds.
            If IO.File.Exists(sPath) Then
                Try
                    icon = New System.Drawing.Icon(sPath)
                    Me.ImageList1.Images.Add(strName, icon)
                    Return Me.ImageList1.Images.IndexOfKey(strName)
                Catch exArgument As ArgumentException
                    Try
                        IO.File.Delete(sPath)
                        Return -1
                    Catch exIO As System.IO.IOException
                        Return -1
                    End Try
                Catch ex As Exception
                    Try
                        IO.File.Delete(sPath)
                        Return -1
                    Catch exIO As System.IO.IOException
                        Return -1
                    End Try
                End Try
            Else
                Return -1
            End If
        Catch ex As Exception
            Return -1
        End Try
    End Function

    ''' <summary>
    ''' Searches every level of the tree for a node whose Name equals key. It returns the first node
    ''' Find reports, or Nothing.
    ''' </summary>
    Private Function GetNodeByKey(ByVal key As String) As System.Windows.Forms.TreeNode
        Dim Nodes() As System.Windows.Forms.TreeNode
        Nodes = Me.tvPopup.Nodes.Find(key, True)
        If Nodes.Length > 0 Then
            Return Nodes(0)
        Else
            Return Nothing
        End If
    End Function

    ''' <summary>
    ''' Same search as GetNodeByKey, reduced to whether any node matched.
    ''' </summary>
    Private Function NodeExist(ByVal key As String) As Boolean
        Dim Nodes() As System.Windows.Forms.TreeNode
        Nodes = Me.tvPopup.Nodes.Find(key, True)
        If Nodes.Length > 0 Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Places BookmarkNode under ParentNode by consuming Path one segment at a time. A missing
    ''' folder node is created and an existing one is reused. When the last segment has been
    ''' removed, the bookmark node is added under that folder; an empty first segment puts the
    ''' bookmark straight under ParentNode. Path is shortened in place, so callers rebuild it before
    ''' each call, and they ignore the Boolean result.
    ''' </summary>
    Private Function CreateNodes(ByVal ParentNode As System.Windows.Forms.TreeNode, ByVal Path As ArrayList) As Boolean
        Dim childnode As TreeNode
        Dim tmpNode As TreeNode
        Dim nodeColor As Color
        Try
            ' Folder nodes are looked up by the name this method gives them: ParentNode's full
            ' path, a backslash and the segment, such as Favorites\Tech.
            childnode = GetNodeByKey(AddTrailing(ParentNode.FullPath, "\"c) & CStr(Path(0)))
            tmpNode = New TreeNode
            If childnode Is Nothing And Not CStr(Path(0)) = "" Then
                tmpNode = ParentNode.Nodes.Add(CStr(Path(0)))
                tmpNode.Name = AddTrailing(ParentNode.FullPath, "\"c) & tmpNode.Text
                tmpNode.SelectedImageIndex = mFolderOpenImage
                tmpNode.ImageIndex = mFolderClosedImage
                tmpNode.ForeColor = nodeColor
                ' Removing the consumed segment decides the next step. An empty list means this
                ' folder is the bookmark's own; otherwise the recursion continues one level down
                ' with the remaining segments.
                Path.RemoveAt(0)
                If Path.Count = 0 Then ' Last node, add bookmark
                    ' The bookmark label starts with chrSortCode so it sorts by that character
                    ' against folder labels, and the caller strips it afterwards. The node Name is
                    ' the Path\ + Name + URL key shared with mobBookmarks.
                    tmpNode = tmpNode.Nodes.Add(CStr(chrSortCode) & BookmarkNode.Name)
                    tmpNode.Name = AddTrailing(BookmarkNode.Path, "\"c) & BookmarkNode.Name & BookmarkNode.URL
                    ' GetIconIndex is asked up to three times. The first call may load the icon
                    ' file and add it to ImageList1, and later calls normally find its key.
                    If GetIconIndex(tmpNode) > -1 Then
                        tmpNode.SelectedImageIndex = GetIconIndex(tmpNode)
                        tmpNode.ImageIndex = GetIconIndex(tmpNode)
                    Else
                        tmpNode.SelectedImageIndex = mBookmarkImage
                        tmpNode.ImageIndex = mBookmarkImage
                    End If
                    tmpNode.ForeColor = nodeColor
                    tmpNode.Tag = BookmarkNode
                    tmpNode.ToolTipText = BookmarkNode.URL.ToString
                    ' An empty URL gives the node a light pink background.
                    If BookmarkNode.URL = vbNullString Then tmpNode.BackColor = Color.LightPink
                    Return True
                Else ' add remaining nodes
                    If Not tmpNode Is Nothing Then
                        CreateNodes(tmpNode, Path)
                    End If
                End If
            ElseIf Not CStr(Path(0)) = "" Then
                Path.RemoveAt(0)
                If Path.Count = 0 Then ' Last node, add bookmark
                    tmpNode = childnode.Nodes.Add(CStr(chrSortCode) & BookmarkNode.Name)
                    tmpNode.Name = AddTrailing(BookmarkNode.Path, "\"c) & BookmarkNode.Name & BookmarkNode.URL
                    If GetIconIndex(tmpNode) > -1 Then
                        tmpNode.SelectedImageIndex = GetIconIndex(tmpNode)
                        tmpNode.ImageIndex = GetIconIndex(tmpNode)
                    Else
                        tmpNode.SelectedImageIndex = mBookmarkImage
                        tmpNode.ImageIndex = mBookmarkImage
                    End If
                    tmpNode.ForeColor = nodeColor
                    tmpNode.Tag = BookmarkNode
                    tmpNode.ToolTipText = BookmarkNode.URL.ToString
                    ' mobExcludedBookmarks is checked against the bookmark's folder path, so every
                    ' bookmark in an excluded folder is drawn in RoyalBlue.
                    If mobExcludedBookmarks.Count > 0 Then
                        If mobExcludedBookmarks.ContainsKey(BookmarkNode.Path) Then
                            tmpNode.ForeColor = Color.RoyalBlue
                        End If
                    End If
                    If BookmarkNode.URL = vbNullString Then tmpNode.BackColor = Color.LightPink
                    ' A name that Synchronizer reports as containing an illegal character is
                    ' flagged orange with an explanatory tooltip. This happens only under the
                    ' Favorites root and only while garrSyncBrowser(BrowserType.IE) is set. Its
                    ' folder is expanded so the flag is visible.
                    If Synchronizer.ContainsIllegalCharacter(BookmarkNode.Name) And GetRootParentNode(tmpNode).Equals("Favorites") And garrSyncBrowser(BrowserType.IE) Then
                        tmpNode.BackColor = Color.Orange
                        tmpNode.ToolTipText = My.Resources.Language.ThisBookmarkContainsNonSupportedChar
                        tmpNode.Parent.Expand()
                    End If
                    Return True
                Else ' add remaining nodes
                    If Not childnode Is Nothing Then
                        CreateNodes(childnode, Path)
                    End If
                End If
            ElseIf CStr(Path(0)) = "" Then
                tmpNode = ParentNode.Nodes.Add(CStr(chrSortCode) & BookmarkNode.Name)
                tmpNode.Name = AddTrailing(BookmarkNode.Path, "\"c) & BookmarkNode.Name & BookmarkNode.URL
                If GetIconIndex(tmpNode) > -1 Then
                    tmpNode.SelectedImageIndex = GetIconIndex(tmpNode)
                    tmpNode.ImageIndex = GetIconIndex(tmpNode)
                Else
                    tmpNode.SelectedImageIndex = mBookmarkImage
                    tmpNode.ImageIndex = mBookmarkImage
                End If
                tmpNode.ForeColor = nodeColor
                tmpNode.Tag = BookmarkNode
                tmpNode.ToolTipText = BookmarkNode.URL.ToString
                If mobExcludedBookmarks.Count > 0 Then
                    If mobExcludedBookmarks.ContainsKey(BookmarkNode.Path) Then
                        tmpNode.ForeColor = Color.RoyalBlue
                    End If
                End If
                If BookmarkNode.URL = vbNullString Then tmpNode.BackColor = Color.LightPink
            End If
        Catch ex As Exception
        End Try
    End Function

    ''' <summary>
    ''' Makes the form visible and opaque at once, without the fade. It then resets the search box
    ''' to its localised placeholder and gives it focus so the user can type immediately.
    ''' </summary>
    Friend Sub ShowPopup()
        Try
            mdblFrmTransparency = 0.9999
            Me.Visible = True
            Me.Opacity = 0.9999
            Me.Show()
            Me.BringToFront()
            Me.txtbSearch.Text = "<" & My.Resources.Language.Search & ">"
            Me.txtbSearch.Focus()
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Selecting everything on click lets the first keystroke replace the placeholder text.
    ''' </summary>
    Private Sub txtbSearch_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtbSearch.Click
        Me.txtbSearch.SelectAll()
    End Sub

    ''' <summary>
    ''' frmPopup_VisibleChanged greys the placeholder; entering the box switches to black for the
    ''' user's own text.
    ''' </summary>
    Private Sub txtbSearch_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtbSearch.Enter
        If Me.txtbSearch.ForeColor <> Color.Black Then Me.txtbSearch.ForeColor = Color.Black
    End Sub

    ''' <summary>
    ''' Expands each ancestor from the node's parent up to the root, so the node itself becomes
    ''' reachable. The node's own children are not expanded.
    ''' </summary>
    Private Sub ExpandTree(ByVal Node As TreeNode)
        If Not Node.Parent Is Nothing Then
            Node.Parent.Expand()
            ExpandTree(Node.Parent)
        End If
    End Sub
    Private Sub InitializeListView()
        With Me.LVSearch
            .Columns.Add("Name", 80, HorizontalAlignment.Left)
            .Columns.Add("Location", 400, HorizontalAlignment.Left)
            .Columns.Add("Keyword", 50, HorizontalAlignment.Left)
        End With
    End Sub

    ''' <summary>
    ''' Adds one LVSearch row from a string array. Element 0 fills the Name column and element 1 the
    ''' next subitem, so the array needs at least two elements or an IndexOutOfRangeException is
    ''' thrown.
    ''' </summary>
    Friend Sub UpdateListViewData(ByVal Bookmark() As String)

        Dim lst As New System.Windows.Forms.ListViewItem(Bookmark(0))
        Dim lstsub1 As System.Windows.Forms.ListViewItem.ListViewSubItem

        lst.Text = Bookmark(0)
        Me.LVSearch.Items.Add(lst)
        Dim lstsub2 As New System.Windows.Forms.ListViewItem.ListViewSubItem(lst, Bookmark(1))
        lstsub1 = New System.Windows.Forms.ListViewItem.ListViewSubItem()
        lstsub1 = lst.SubItems.Add(lstsub2)

    End Sub

    ''' <summary>
    ''' Walks Nodes, and with Recursive their descendants, looking for SearchString as a
    ''' case-insensitive substring of each label. A matched node is highlighted and made visible,
    ''' and a matched bookmark is also listed in LVSearch with its name, URL and folder path. With
    ''' chkbSearchInURIS checked, a node whose label misses but whose URL contains the text is
    ''' handled the same way. Each recursion level opens its own BeginUpdate/EndUpdate pair.
    ''' </summary>
    Public Function SearchTreeview(ByVal SearchString As String, ByVal Nodes As System.Windows.Forms.TreeNodeCollection, Optional ByVal ExactMatch As Boolean = False, Optional ByVal Recursive As Boolean = True) As Boolean

        Dim bRet As Boolean = False
        Dim item As System.Windows.Forms.TreeNode
        Dim Bookmark As BMSBookmark
        Dim lst As System.Windows.Forms.ListViewItem
        Dim BookmarkKeyword As BMSBookmark
        Dim lstKeyword As System.Windows.Forms.ListViewItem

        Try
            tvPopup.BeginUpdate()
            For Each item In Nodes
                ' Every visited node starts with a white background. An empty SearchString stops
                ' there, leaving the node's text colour as it was.
                item.BackColor = System.Drawing.Color.White
                If SearchString.Length > 0 Then
                    If item.Text.ToUpper.IndexOf(SearchString.ToUpper) <> -1 Then
                        item.BackColor = System.Drawing.SystemColors.Highlight
                        item.ForeColor = System.Drawing.SystemColors.HighlightText
                        ' Folder nodes have no Tag, so they are highlighted but not listed.
                        Bookmark = CType(item.Tag, BMSBookmark)

                        If Not Bookmark Is Nothing Then
                            lst = New System.Windows.Forms.ListViewItem(Bookmark.Name.ToString)
                            lst.Tag = Bookmark
                            lst.ToolTipText = Bookmark.Path.ToString
                            lst.SubItems.Add(Bookmark.URL.ToString)
                            lst.SubItems.Add(DeleteTrailing(Bookmark.Path.ToString, "\"c))
                            Me.LVSearch.Items.Add(lst)
                        End If

                        item.EnsureVisible()
                        bRet = True

                    ElseIf Me.chkbSearchInURIS.Checked Then
                        ' For example, searching wiki highlights a bookmark labelled Encyclopedia
                        ' whose URL contains wiki. These rows carry two more subitems, LastVisit
                        ' and Comment, and the path keeps its trailing backslash.
                        If Not item.Tag Is Nothing Then
                            BookmarkKeyword = CType(item.Tag, BMSBookmark)
                            If BookmarkKeyword.URL.ToUpper.IndexOf(SearchString.ToUpper) <> -1 Then
                                item.BackColor = System.Drawing.SystemColors.Highlight
                                item.ForeColor = System.Drawing.SystemColors.HighlightText
                                If Not BookmarkKeyword Is Nothing Then
                                    lstKeyword = New System.Windows.Forms.ListViewItem(BookmarkKeyword.Name.ToString)
                                    lstKeyword.Tag = BookmarkKeyword
                                    lstKeyword.ToolTipText = BookmarkKeyword.Path.ToString
                                    lstKeyword.SubItems.Add(BookmarkKeyword.URL.ToString)
                                    lstKeyword.SubItems.Add(BookmarkKeyword.Path.ToString)
                                    lstKeyword.SubItems.Add(BookmarkKeyword.LastVisit)
                                    lstKeyword.SubItems.Add(BookmarkKeyword.Comment)
                                    Me.LVSearch.Items.Add(lstKeyword)
                                End If
                                item.EnsureVisible()
                                bRet = True
                            End If
                        End If
                    Else
                        ' A node matching neither test goes back to the normal window colours.
                        item.ForeColor = System.Drawing.SystemColors.WindowText
                        item.BackColor = System.Drawing.SystemColors.Window
                    End If
                End If
                If Recursive AndAlso (item.Nodes.Count > 0) Then
                    SearchTreeview(SearchString, item.Nodes, ExactMatch, Recursive)
                End If
            Next
            tvPopup.EndUpdate()

            Return bRet
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Highlights and scrolls to every node whose label contains the bookmark's name,
    ''' case-insensitively, and whose Tag has exactly the same URL. Nodes whose label doesn't
    ''' contain the name are reset to window colours. A node whose label matches but whose URL
    ''' differs keeps its current colours.
    ''' </summary>
    Public Function LocateTreeviewBookmark(ByVal bookmark As BMSBookmark, ByVal Nodes As System.Windows.Forms.TreeNodeCollection, Optional ByVal ExactMatch As Boolean = False, Optional ByVal Recursive As Boolean = True) As Boolean

        Dim bRet As Boolean = False
        Dim item As System.Windows.Forms.TreeNode
        Dim BookmarkKeyword As BMSBookmark

        Try
            For Each item In Nodes
                If bookmark.Name.Length > 0 Then
                    If item.Text.ToUpper.IndexOf(bookmark.Name.ToUpper) <> -1 Then
                        BookmarkKeyword = CType(item.Tag, BMSBookmark)
                        If Not BookmarkKeyword Is Nothing Then
                            If BookmarkKeyword.URL = bookmark.URL Then
                                item.BackColor = System.Drawing.SystemColors.Highlight
                                item.ForeColor = System.Drawing.SystemColors.HighlightText
                                item.EnsureVisible()
                            End If
                        End If
                    Else
                        item.ForeColor = System.Drawing.SystemColors.WindowText
                        item.BackColor = System.Drawing.SystemColors.Window
                    End If
                Else
                    item.ForeColor = System.Drawing.SystemColors.WindowText
                    item.BackColor = System.Drawing.SystemColors.Window
                End If
                If Recursive AndAlso (item.Nodes.Count > 0) Then
                    LocateTreeviewBookmark(bookmark, item.Nodes, ExactMatch, Recursive)
                End If
            Next
            Return bRet
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' RemoveSortCode strips the sort prefix from every label in Nodes and all their descendants.
    ''' Only a first character equal to chrSortCode, as SetSortAsc or SetSortDesc set it, is
    ''' recognised. Any other first character is left in place. It returns True unless an
    ''' exception is rethrown.
    ''' </summary>
    Public Function RemoveSortCode(ByVal Nodes As System.Windows.Forms.TreeNodeCollection) As Boolean
        Dim item As System.Windows.Forms.TreeNode

        Try
            For Each item In Nodes
                ' AscW reads the first character; an empty label makes it throw an
                ' ArgumentException, which is rethrown. TrimStart removes every leading copy, so a
                ' label prefixed twice comes back clean.
                If AscW(item.Text) = AscW(chrSortCode) Then
                    item.Text = item.Text.TrimStart(chrSortCode)
                End If

                If item.Nodes.Count > 0 Then
                    RemoveSortCode(item.Nodes)
                End If

            Next
            Return True
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' AddSortCode puts chrSortCode in front of every bookmark label (nodes with a Tag) whose first
    ''' character is not chrSortCode already. Folders and roots are never prefixed, so during a sort
    ''' every bookmark label starts with the same character while folder labels keep their own.
    ''' </summary>
    Public Function AddSortCode(ByVal Nodes As System.Windows.Forms.TreeNodeCollection) As Boolean
        Dim item As System.Windows.Forms.TreeNode

        Try
            For Each item In Nodes
                ' Only bookmarks, recognised by their Tag, get the prefix. The check on the first
                ' character stops a second prefix from being added when the method runs twice.
                If Not item.Tag Is Nothing AndAlso (Not item.Text Is Nothing And item.Text.Length >= 1) Then
                    If AscW(item.Text) <> AscW(chrSortCode) Then
                        item.Text = chrSortCode & item.Text
                    End If
                End If
                If item.Nodes.Count > 0 Then
                    AddSortCode(item.Nodes)
                End If
            Next
            Return True
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    Private Sub btnSearch_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSearch.Click
        Try
            ' The search runs only for two or more characters. First the tree collapses back to
            ' its roots and the result list is cleared. Then the results panel opens and the form
            ' is resized, so each search starts from the same layout.
            If Me.txtbSearch.Text.Length >= 2 Then
                Me.tvPopup.SuspendLayout()
                Me.tvPopup.BeginUpdate()
                Me.tvPopup.CollapseAll()
                If Me.tvPopup.Nodes.Count > 1 AndAlso Me.tvPopup.Nodes(1).Nodes.Count > 0 Then Me.tvPopup.Nodes(1).Collapse()
                Me.tvPopup.Nodes(0).Expand()
                If Me.tvPopup.Nodes.Count > 1 AndAlso Me.tvPopup.Nodes(1).Nodes.Count > 0 Then Me.tvPopup.Nodes(1).Expand()
                Me.LVSearch.Items.Clear()
                Me.SplitContainer.Panel2Collapsed = False
                ResizePopup()
                ' The text is trimmed before searching. A True result turns the box LightSalmon
                ' and False turns it white.
                If SearchTreeview(Trim(Me.txtbSearch.Text), Me.tvPopup.Nodes) Then
                    Me.txtbSearch.BackColor = System.Drawing.Color.LightSalmon
                Else
                    Me.txtbSearch.BackColor = System.Drawing.Color.White
                End If
                Me.tvPopup.EndUpdate()
                Me.tvPopup.ResumeLayout()
            End If
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    Private Sub txtbSearch_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtbSearch.KeyUp

        ' Enter repeats btnSearch_Click's steps; other keys only change the text.
        If e.KeyCode = Keys.Enter Then

            Try
                If Me.txtbSearch.Text.Length >= 2 Then
                    Me.tvPopup.SuspendLayout()
                    Me.tvPopup.BeginUpdate()
                    Me.tvPopup.CollapseAll()
                    If Me.tvPopup.Nodes.Count > 1 AndAlso Me.tvPopup.Nodes(1).Nodes.Count > 0 Then Me.tvPopup.Nodes(1).Collapse()
                    Me.tvPopup.Nodes(0).Expand()
                    If Me.tvPopup.Nodes.Count > 1 AndAlso Me.tvPopup.Nodes(1).Nodes.Count > 0 Then Me.tvPopup.Nodes(1).Expand()
                    Me.LVSearch.Items.Clear()
                    Me.SplitContainer.Panel2Collapsed = False
                    ResizePopup()
                    If SearchTreeview(Trim(Me.txtbSearch.Text), Me.tvPopup.Nodes) Then
                        Me.txtbSearch.BackColor = System.Drawing.Color.LightSalmon
                    Else
                        Me.txtbSearch.BackColor = System.Drawing.Color.White
                    End If
                    Me.tvPopup.EndUpdate()
                    Me.tvPopup.ResumeLayout()
                End If
            Catch ex As Exception
                Throw ex
            End Try
        End If
    End Sub

    Private Sub tvPopup_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles tvPopup.KeyUp
        Dim Bookmark As BMSBookmark
        ' Up on the Favorites root moves focus back to the search box. Enter opens a bookmark's
        ' URL or toggles a folder, unless a delete has just happened, in which case it only clears
        ' mblnInDelete. Delete passes the key event to mnuDelete_Click as its event arguments.
        Select Case e.KeyCode
            Case System.Windows.Forms.Keys.Up
                If Me.tvPopup.SelectedNode.Text = "Favorites" Then
                    Me.txtbSearch.Focus()
                End If
            Case System.Windows.Forms.Keys.Enter ' Open link
                If Not mblnInDelete Then
                    If Not Me.tvPopup.SelectedNode.Tag Is Nothing Then
                        Bookmark = CType(Me.tvPopup.SelectedNode.Tag, BMSBookmark)
                        OpenDocument(Bookmark.URL)
                    Else
                        If Me.tvPopup.SelectedNode.IsExpanded Then
                            Me.tvPopup.SelectedNode.Collapse()
                        Else
                            Me.tvPopup.SelectedNode.Expand()
                        End If
                    End If
                Else
                    mblnInDelete = False
                End If
            Case System.Windows.Forms.Keys.Delete
                mnuDelete_Click(sender, e)
        End Select
    End Sub

    ''' <summary>
    ''' Returns the Text of the top-level node above Node by recursing through Parent, so any
    ''' bookmark under Favorites gives Favorites; a root returns its own Text. On an exception it
    ''' returns the empty string.
    ''' </summary>
    Private Function GetRootParentNode(ByVal Node As System.Windows.Forms.TreeNode) As String
        Dim strId As String = ""
        Dim strRet As String
        Try
            'Recursively obtain the root parent
            If Not Node.Parent Is Nothing Then
                strId = GetRootParentNode(Node.Parent)
                Return strId
            End If
            strRet = Node.Text
        Catch ex As Exception
            'Eat it
            Return strId
        End Try
        Return strRet
    End Function

    ''' <summary>
    ''' Every mouse press stops the auto-hide countdown first. A left click selects the node under
    ''' the pointer and reapplies the colour it had before selection. A right click sets which
    ''' context-menu items are enabled for the node under the pointer.
    ''' </summary>
    Private Sub tvPopup_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles tvPopup.MouseDown
        ResetTimer()
        If e.Button = MouseButtons.Left Then
            'Left Mouse Button pressed
            Dim ClickTarget As TreeNode
            Dim fColor As System.Drawing.Color
            ClickTarget = Me.tvPopup.GetNodeAt(e.X, e.Y)
            If Not ClickTarget Is Nothing Then
                fColor = ClickTarget.ForeColor
                Me.tvPopup.SelectedNode = ClickTarget
                Me.tvPopup.SelectedNode.ForeColor = fColor
            End If
        ElseIf e.Button = MouseButtons.Right Then
            'Right Mouse Button pressed
            Dim ClickTarget As TreeNode
            Dim strRoot As String

            ClickTarget = Me.tvPopup.GetNodeAt(e.X, e.Y)

            If Not ClickTarget Is Nothing Then
                ' Under Favorites, a bookmark gets Open, Validate, Properties, WhoIs and IArchive
                ' enabled, with Rename and Delete following GetBrowserFlag(BrowserType.IE). Under
                ' Subscriptions, Rename, Delete and Properties are off. Under any other root only
                ' Rename and Delete are set. Items not touched in a branch keep the state the
                ' previous right click left.
                If Not ClickTarget.Tag Is Nothing Then
                    strRoot = GetRootParentNode(ClickTarget)
                    If strRoot.Equals("Favorites") Then
                        ' open, validate, create separator, rename, delete, properties, seperator, whois, iarchive, browse similar
                        Me.tvPopup.ContextMenuStrip.Items(MenuItems.Open).Enabled = True
                        Me.tvPopup.ContextMenuStrip.Items(MenuItems.Validate).Enabled = True
                        If GetBrowserFlag(BrowserType.IE) = CheckState.Unchecked Then
                            Me.tvPopup.ContextMenuStrip.Items(MenuItems.Rename).Enabled = False
                            Me.tvPopup.ContextMenuStrip.Items(MenuItems.Delete).Enabled = False
                        Else
                            Me.tvPopup.ContextMenuStrip.Items(MenuItems.Rename).Enabled = True
                            Me.tvPopup.ContextMenuStrip.Items(MenuItems.Delete).Enabled = True
                        End If
                        Me.tvPopup.ContextMenuStrip.Items(MenuItems.Properties).Enabled = True
                        Me.tvPopup.ContextMenuStrip.Items(MenuItems.WhoIs).Enabled = True
                        Me.tvPopup.ContextMenuStrip.Items(MenuItems.IArchive).Enabled = True
                    ElseIf strRoot.Equals("Subscriptions") Then
                        Me.tvPopup.ContextMenuStrip.Items(MenuItems.Rename).Enabled = False
                        Me.tvPopup.ContextMenuStrip.Items(MenuItems.Delete).Enabled = False
                        Me.tvPopup.ContextMenuStrip.Items(MenuItems.Properties).Enabled = False
                        Me.tvPopup.ContextMenuStrip.Items(MenuItems.WhoIs).Enabled = True
                        Me.tvPopup.ContextMenuStrip.Items(MenuItems.IArchive).Enabled = True
                    Else
                        If GetBrowserFlag(BrowserType.IE) = CheckState.Unchecked Then
                            Me.tvPopup.ContextMenuStrip.Items(MenuItems.Rename).Enabled = False
                            Me.tvPopup.ContextMenuStrip.Items(MenuItems.Delete).Enabled = False
                        Else
                            Me.tvPopup.ContextMenuStrip.Items(MenuItems.Rename).Enabled = True
                            Me.tvPopup.ContextMenuStrip.Items(MenuItems.Delete).Enabled = True
                        End If
                    End If
                Else
                    ' A folder or root disables the five bookmark-only actions. Open and Validate
                    ' stay as they were, and mnuOpenLink_Click and mnuValidateLink_Click handle
                    ' folders themselves.
                    Me.tvPopup.ContextMenuStrip.Items(MenuItems.Rename).Enabled = False
                    Me.tvPopup.ContextMenuStrip.Items(MenuItems.Delete).Enabled = False
                    Me.tvPopup.ContextMenuStrip.Items(MenuItems.Properties).Enabled = False
                    Me.tvPopup.ContextMenuStrip.Items(MenuItems.WhoIs).Enabled = False
                    Me.tvPopup.ContextMenuStrip.Items(MenuItems.IArchive).Enabled = False
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Applies the node's site icon when GetIconIndex finds one; otherwise the node keeps its
    ''' current image. Exceptions are rethrown.
    ''' </summary>
    Public Sub FreshenIcon(ByVal node As System.Windows.Forms.TreeNode)
        Try
            If GetIconIndex(node) > -1 Then
                node.SelectedImageIndex = GetIconIndex(node)
                node.ImageIndex = GetIconIndex(node)
            End If
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Walks node's descendants depth-first: each child's subtree is refreshed before the child
    ''' itself. Only bookmark nodes, those with a Tag, are touched, and node itself is not
    ''' refreshed.
    ''' </summary>
    Public Sub FreshenIcons(ByVal node As System.Windows.Forms.TreeNode)
        Dim item As System.Windows.Forms.TreeNode
        Try
            For Each item In node.Nodes
                If item.Nodes.Count > 0 Then FreshenIcons(item)
                If Not item.Tag Is Nothing Then
                    Try
                        FreshenIcon(item)
                    Catch ex As Exception
                        Throw ex
                    End Try
                End If
            Next
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Resets colours across Nodes and all descendants. Under Favorites with IE sync on, labels
    ''' that Synchronizer flags keep the orange warning. Every other node gets a white background
    ''' and the control-text colour. Tooltips are left as they were.
    ''' </summary>
    Public Sub ClearTreeview(ByVal Nodes As System.Windows.Forms.TreeNodeCollection)
        Dim item As System.Windows.Forms.TreeNode
        Dim bRet As Boolean = False
        Try
            For Each item In Nodes
                If Synchronizer.ContainsIllegalCharacter(item.Text) And GetRootParentNode(item).Equals("Favorites") And garrSyncBrowser(BrowserType.IE) Then
                    item.BackColor = Color.Orange
                    item.ToolTipText = My.Resources.Language.ThisBookmarkContainsNonSupportedChar
                Else
                    item.BackColor = Color.White
                    item.ForeColor = System.Drawing.SystemColors.ControlText
                End If
                If item.Nodes.Count > 0 Then ClearTreeview(item.Nodes)
            Next
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Sets a white background and the given colour on each node in Nodes, then runs ClearTreeview
    ''' over each node's children.
    ''' </summary>
    Public Sub SetLinksForeColor(ByVal Nodes As System.Windows.Forms.TreeNodeCollection, ByVal Color As System.Drawing.Color)
        Dim item As System.Windows.Forms.TreeNode
        Dim bRet As Boolean = False
        Try
            For Each item In Nodes
                item.BackColor = System.Drawing.Color.White
                item.ForeColor = Color
                If item.Nodes.Count > 0 Then ClearTreeview(item.Nodes)
            Next
        Catch ex As Exception
            Throw ex
        End Try
    End Sub


    ''' <summary>
    ''' The form is never closed here: e.Cancel keeps it alive, and TmrPopup fades it out with a 0.8
    ''' step and then hides it. From 0.9999 that takes three ticks: 0.1999, then -0.6001, which
    ''' Form.Opacity clamps to 0, then the hide. When gblnSyncCurrent is False, the close also
    ''' raises the sequence number and starts a synchronisation for the first selected browser.
    ''' </summary>
    Private Sub frmPopup_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
        Me.TmrPopup.Enabled = True
        mdblDeltaTransparency = 0.8
        mintFrmState = FrmState.Closing
        mCloseRequested = True
        If Not gblnSyncCurrent Then
            SetSequenceNumber(gintToken + 1L)
            Dim FirstBrowser As BrowserType = GetFirstSelectedBrowser()
            If FirstBrowser <> -1 Then
                gintSyncTriggeredBy = FirstBrowser
                ' An IDLE state stops mobIEBrowser's watch and moves to SYNC, and SYNC moves to
                ' SYNCW; other states are left alone. ConfigTimers runs in all three cases.
                Select Case gintState
                    Case State.IDLE
                        mobIEBrowser.StopWatch()
                        gintState = State.SYNC
                    Case State.SYNC
                        gintState = State.SYNCW
                    Case Else
                End Select
                ConfigTimers()
            Else
                LogIT("GetFirstSelectedBrowser returned -1", EventLogEntryType.Error)
            End If
        End If
        e.Cancel = True
    End Sub

    ''' <summary>
    ''' Opens the server's search page for a folder name. GetServerURI() is followed by
    ''' search/index.php?s= and the URL-encoded name, so My Links becomes s=My+Links. Nothing opens
    ''' for a Nothing name.
    ''' </summary>
    Private Sub ShowClusters(ByVal strCluster As String)
        If Not strCluster Is Nothing Then
            Dim uri As System.Uri
            Try
                OpenDocument(GetServerURI() & "search/index.php?s=" & HttpUtility.UrlEncode(strCluster))
            Catch ex As Exception
                Throw ex
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Auto-hide timeout: this tick disables itself and hands over to TmrPopup with a slow 0.02
    ''' step. From 0.9999 the fade takes 50 ticks to reach -0.0001, and the 51st tick hides the
    ''' form. mCloseRequested is not set, so pointer activity can still cancel this fade through
    ''' ResetTimer.
    ''' </summary>
    Private Sub tmrDisplay_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles TmrDisplay.Tick
        Me.TmrPopup.Enabled = True
        Me.TmrDisplay.Enabled = False
        mintFrmState = FrmState.Closing
        mdblFrmTransparency = 0.9999
        mdblDeltaTransparency = 0.02
    End Sub

    Private Sub TmrPopup_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TmrPopup.Tick
        Try
            Select Case mintFrmState
                Case FrmState.Opening
                    ' Opening adds half steps until past 0.5 and quarter steps after that. From 0
                    ' the opacity goes to 0.5, then 1.0, and the next tick pins it at 0.9999. The
                    ' timer keeps ticking in this state until ResetTimer or a close stops or
                    ' redirects it.
                    mdblDeltaTransparency = 0.5
                    If mdblFrmTransparency < 0.9999 Then
                        If mdblFrmTransparency > 0.5 Then
                            mdblFrmTransparency += mdblDeltaTransparency / 2
                        Else
                            mdblFrmTransparency += mdblDeltaTransparency
                        End If
                        Me.Opacity = mdblFrmTransparency
                    Else
                        Me.Opacity = 0.9999
                    End If
                Case FrmState.Closing
                    ' Closing subtracts the step each tick. Once the value is at or below zero,
                    ' the timer stops itself and the form is hidden, not disposed.
                    If mdblFrmTransparency > 0.0 Then
                        mdblFrmTransparency -= mdblDeltaTransparency
                        Me.Opacity = mdblFrmTransparency
                    Else
                        Me.TmrPopup.Enabled = False
                        Me.Hide()
                    End If
                Case Else
            End Select
        Catch ex As Exception
            Throw ex
        End Try

    End Sub

    ''' <summary>
    ''' Double-clicking a bookmark opens its URL. Folders are left to the tree's own expand and
    ''' collapse.
    ''' </summary>
    Private Sub tvPopup_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles tvPopup.DoubleClick
        If Not Me.tvPopup.SelectedNode.Tag Is Nothing Then
            Try
                Dim Bookmark As BMSBookmark
                Bookmark = CType(Me.tvPopup.SelectedNode.Tag, BMSBookmark)
                OpenDocument(Bookmark.URL)
            Catch ex As Exception
                Throw ex
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Releasing the right button selects the node under the pointer. The context-menu handlers all
    ''' act on SelectedNode, so they work on the node that was clicked.
    ''' </summary>
    Private Sub tvPopup_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles tvPopup.MouseUp
        If e.Button = MouseButtons.Right Then
            Dim ClickTarget As TreeNode
            ClickTarget = Me.tvPopup.GetNodeAt(e.X, e.Y)
            If Not ClickTarget Is Nothing Then Me.tvPopup.SelectedNode = ClickTarget
        End If
    End Sub

    ''' <summary>
    ''' Moves the dragged node under the node tvPopup_DragOver last selected, or to the top level
    ''' when none is selected. Only the tree changes; no bookmark data or file is updated here.
    ''' </summary>
    Private Sub tvPopup_DragDrop(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles tvPopup.DragDrop
        ' Check for the custom TreeNode format, and break
        ' if the data is not in this format.
        If Not e.Data.GetDataPresent("System.Windows.Forms.TreeNode", True) Then
            Return
        End If

        ' Convert sender to a TreeView control.
        Dim tree As System.Windows.Forms.TreeView = CType(sender, System.Windows.Forms.TreeView)

        ' Retrieve the selected TreeNode object.
        Dim tn As System.Windows.Forms.TreeNode = CType(e.Data.GetData("System.Windows.Forms.TreeNode"), System.Windows.Forms.TreeNode)

        ' Retrieve the target of the drop.
        Dim targetNode As System.Windows.Forms.TreeNode = tree.SelectedNode

        ' The node is detached first because a TreeNode can belong to only one collection at a
        ' time.
        tn.Remove()

        If targetNode Is Nothing Then
            tree.Nodes.Add(tn)
        Else
            targetNode.Nodes.Add(tn)
        End If

        tn.EnsureVisible()
        tree.SelectedNode = tn

    End Sub

    ''' <summary>
    ''' Starts a move drag carrying the TreeNode itself, which is the format tvPopup_DragEnter,
    ''' DragOver and DragDrop check for.
    ''' </summary>
    Private Sub tvPopup_ItemDrag(ByVal sender As Object, ByVal e As System.Windows.Forms.ItemDragEventArgs) Handles tvPopup.ItemDrag
        ' Begin Dragging
        Me.DoDragDrop(e.Item, System.Windows.Forms.DragDropEffects.Move)
    End Sub

    Private Sub tvPopup_AfterSelect(ByVal sender As System.Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles tvPopup.AfterSelect
    End Sub

    Private Sub mnuEdit_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        If Not Me.tvPopup.SelectedNode.FullPath Is Nothing Then
            Try
                Dim Path As String = tvPopup.SelectedNode.FullPath
            Catch ex As Exception
                Throw ex
            End Try
        End If
    End Sub

    Private Sub mnuRename_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuRename.Click, cmsRename.Click
        If Not Me.tvPopup.SelectedNode.FullPath Is Nothing Then
            Try
                Dim Path As String = tvPopup.SelectedNode.FullPath
            Catch ex As Exception
                Throw ex
            End Try
        End If
    End Sub

    ''' <summary>
    ''' This deletes the bookmark's .url file under the user's Favorites folder, at Path\Name.url;
    ''' without that file the bookmark leaves mobBookmarks and the browsers are written. The tree
    ''' node is removed either way. Clearing gblnSyncCurrent makes frmPopup_Closing raise the
    ''' sequence number on the next close. Any exception shows the not-well-formed message.
    ''' </summary>
    Private Sub mnuDelete_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuDelete.Click, cmsDelete.Click

        Dim CurrentBookmark As New BMSBookmark
        ' Only bookmark nodes can be deleted; a folder or root selection does nothing.
        If Not Me.tvPopup.SelectedNode.Tag Is Nothing Then
            Dim result As MsgBoxResult
            Try
                CurrentBookmark = CType(Me.tvPopup.SelectedNode.Tag, BMSBookmark)
                result = MsgBox(My.Resources.Language.AreYouSureYouWantToDelete & " '" & CurrentBookmark.Name & "'?", MsgBoxStyle.Question Or MsgBoxStyle.YesNo, "PriveTro")

                If result = MsgBoxResult.Yes Then
                    Dim strFavorites As String = AddTrailing(Environment.GetFolderPath(Environment.SpecialFolder.Favorites), "\"c)
                    ' For Path Tech and Name News, the file is <Favorites folder>\Tech\News.url.
                    Dim localpath As String = strFavorites & AddTrailing(CurrentBookmark.Path, "\"c) & CurrentBookmark.Name & ".url"

                    ' This is the same Path\ + Name + URL key the tree uses as the node Name, so
                    ' it matches the mobBookmarks entry for this bookmark.
                    Dim key As String = AddTrailing(CurrentBookmark.Path, "\"c) & CurrentBookmark.Name & CurrentBookmark.URL

                    ' The node leaves the tree before any file work, so it is gone from the view
                    ' even if the later steps fail.
                    Me.tvPopup.SelectedNode.Remove()
                    mblnInDelete = True
                    gblnSyncCurrent = False
                    ' When the .url file exists, only the file is deleted here and mobBookmarks is
                    ' left as it is.
                    If IO.File.Exists(localpath) Then
                        IO.File.Delete(localpath)
                    Else
                        'Without a .url file the browsers are written from the tree, as a rename does
                        mobBookmarks.Remove(key)
                        Synchronizer.StopFSWatchers()
                        Synchronizer.WriteBookmarks()
                    End If
                End If
            Catch
                MsgBox(My.Resources.Language.BookmarkNotProperlyFormed, MsgBoxStyle.Exclamation)
            End Try
        End If

    End Sub

    ''' <summary>
    ''' Opens the bookmark and also starts a ValidateSite check with False as its second argument; a
    ''' folder is expanded instead.
    ''' </summary>
    Private Sub mnuOpenLink_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuOpenLink.Click, cmsOpenLink.Click
        If Not Me.tvPopup.SelectedNode.FullPath Is Nothing Then
            Try
                If Not Me.tvPopup.SelectedNode.Tag Is Nothing Then
                    Dim Bookmark As BMSBookmark = CType(tvPopup.SelectedNode.Tag, BMSBookmark)
                    OpenDocument(Bookmark.URL)
                    ValidateLink.ValidateSite(Bookmark.URL, False)
                Else
                    Me.tvPopup.SelectedNode.Expand()
                End If
            Catch ex As Exception
                MsgBox(My.Resources.Language.BookmarkNotProperlyFormed, MsgBoxStyle.Exclamation)
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Collapses everything and clears search highlighting through ClearTreeview, all inside one
    ''' update batch.
    ''' </summary>
    Private Sub mnuCollapse_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuCollapse.Click, cmsCollapseAll.Click
        Me.tvPopup.SuspendLayout()
        Me.tvPopup.BeginUpdate()
        Me.tvPopup.CollapseAll()
        ClearTreeview(Me.tvPopup.Nodes)
        Me.tvPopup.EndUpdate()
        Me.tvPopup.ResumeLayout()
    End Sub

    ''' <summary>
    ''' Returns the window to its opening layout. The roots are expanded, the results panel is
    ''' closed and cleared, and highlights are removed. SetInitialSize recomputes the size and the
    ''' bottom-right position.
    ''' </summary>
    Private Sub mnuResetView_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuResetView.Click, cmsResetWindow.Click
        Me.tvPopup.SuspendLayout()
        Me.tvPopup.BeginUpdate()
        Me.tvPopup.CollapseAll()
        Me.tvPopup.Nodes(0).Expand()
        If Me.tvPopup.Nodes.Count > 1 Then Me.tvPopup.Nodes(1).Expand()
        Me.SplitContainer.Panel2Collapsed = True
        SetInitialSize()
        ClearTreeview(Me.tvPopup.Nodes)
        Me.LVSearch.Items.Clear()
        Me.tvPopup.CausesValidation = True
        Me.tvPopup.EndUpdate()
        Me.tvPopup.ResumeLayout()
    End Sub

    Private Sub mnuExpand_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuExpand.Click, cmsExpandAll.Click
        Me.tvPopup.SuspendLayout()
        Me.tvPopup.BeginUpdate()
        Me.tvPopup.ExpandAll()
        Me.tvPopup.EndUpdate()
        Me.tvPopup.ResumeLayout()
    End Sub

    ''' <summary>
    ''' Menu actions that reach the server first check SubscriptionValid and show the trial notice
    ''' instead when it fails. A bookmark is validated with True as ValidateSite's second argument.
    ''' A folder validates every bookmark below it through GetSiteIcons.
    ''' </summary>
    Private Sub mnuValidateLink_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuValidate.Click, cmsValidate.Click
        If SubscriptionValid() Then
            If Not Me.tvPopup.SelectedNode.Tag Is Nothing Then

                Try
                    Dim Bookmark As BMSBookmark = CType(tvPopup.SelectedNode.Tag, BMSBookmark)
                    ValidateLink.ValidateSite(Bookmark.URL, True)
                Catch ex As Exception
                    MsgBox(My.Resources.Language.BookmarkNotProperlyFormed, MsgBoxStyle.Exclamation)
                End Try

            Else
                ' The confirmation counts only the folder's direct children: 11 bookmarks ask
                ' first, while 8 subfolders holding hundreds do not. Only Yes proceeds; No and
                ' Cancel do nothing.
                If Me.tvPopup.SelectedNode.Nodes.Count > 10 Then
                    Dim result As MsgBoxResult
                    result = MsgBox("Checking all of the links in this folder may take a while..." & Chr(10) & Chr(13) & "Do you want to continue?", MsgBoxStyle.YesNoCancel Or MsgBoxStyle.Question)
                    If result = MsgBoxResult.Yes Then GetSiteIcons(tvPopup.SelectedNode)
                Else
                    GetSiteIcons(tvPopup.SelectedNode)
                End If
            End If
        Else
            ShowNotice(My.Resources.Language.TrialIntroductionText, 15, AddTrailing(CStr(GetRegistryKey("Root")), "/"c) & "common/presales.php", "")
        End If

    End Sub

    ''' <summary>
    ''' Walks node's descendants depth-first, calling ValidateSite with False for each bookmark. A
    ''' failure is rethrown and ends the walk.
    ''' </summary>
    Private Sub GetSiteIcons(ByVal node As System.Windows.Forms.TreeNode)
        Dim item As System.Windows.Forms.TreeNode
        Dim Bookmark As BMSBookmark
        For Each item In node.Nodes
            If item.Nodes.Count > 0 Then GetSiteIcons(item)
            If Not item.Tag Is Nothing Then
                Try
                    Bookmark = CType(item.Tag, BMSBookmark)
                    ValidateLink.ValidateSite(Bookmark.URL, False)
                Catch ex As Exception
                    Throw ex
                End Try
            End If
        Next
    End Sub

    ''' <summary>
    ''' When ValidateLink raises IconDownloadComplete, FreshenIcons refreshes the descendants of the
    ''' currently selected node.
    ''' </summary>
    Private Sub ValidateLink_IconDownloadComplete() Handles ValidateLink.IconDownloadComplete
        FreshenIcons(Me.tvPopup.SelectedNode)
    End Sub

    Private Sub ValidateLink_ValidateComplete() Handles ValidateLink.ValidateComplete

    End Sub

    ''' <summary>
    ''' Shares the Rename menu events with mnuRename_Click and starts in-place editing.
    ''' tvPopup_BeforeLabelEdit cancels it for folders, and tvPopup_AfterLabelEdit validates and
    ''' commits the new name.
    ''' </summary>
    Private Sub mnuEditLink_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuRename.Click, cmsRename.Click
        Me.tvPopup.SelectedNode.BeginEdit()
    End Sub

    ''' <summary>
    ''' Opens the registry's InternetArchiveURI followed by the bookmark's URL-encoded host. Only
    ''' the host is sent, so the URL's path and query are dropped.
    ''' </summary>
    Private Sub mnuSiteHistory_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuArchive.Click, cmsInternetArchive.Click
        If SubscriptionValid() Then
            If Not Me.tvPopup.SelectedNode.Tag Is Nothing Then
                Try
                    Dim Bookmark As BMSBookmark = CType(Me.tvPopup.SelectedNode.Tag, BMSBookmark)
                    ' A URL that System.Uri cannot parse throws here and shows the not-well-formed
                    ' message.
                    Dim uri As Uri = New Uri(Bookmark.URL)
                    OpenDocument(AddTrailing(CStr(GetRegistryKey("InternetArchiveURI")), "/"c) & HttpUtility.UrlEncode(uri.Host))
                Catch ex As Exception
                    MsgBox(My.Resources.Language.BookmarkNotProperlyFormed, MsgBoxStyle.Exclamation)
                End Try

            End If
        Else
            ShowNotice(My.Resources.Language.TrialIntroductionText, 15, AddTrailing(CStr(GetRegistryKey("Root")), "/"c) & "common/presales.php", "")
        End If
    End Sub

    ''' <summary>
    ''' Same pattern as mnuSiteHistory_Click, built on the WhoISProviderURI registry value.
    ''' </summary>
    Private Sub mnuWhoIs_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuWhois.Click, cmsWhoIs.Click
        If SubscriptionValid() Then
            If Not Me.tvPopup.SelectedNode.Tag Is Nothing Then
                Try
                    Dim Bookmark As BMSBookmark = CType(Me.tvPopup.SelectedNode.Tag, BMSBookmark)
                    Dim uri As Uri = New Uri(Bookmark.URL)
                    OpenDocument(AddTrailing(CStr(GetRegistryKey("WhoISProviderURI")), "/"c) & HttpUtility.UrlEncode(uri.Host))
                Catch ex As Exception
                    MsgBox(My.Resources.Language.BookmarkNotProperlyFormed, MsgBoxStyle.Exclamation)
                End Try
            End If
        Else
            ShowNotice(My.Resources.Language.TrialIntroductionText, 15, AddTrailing(CStr(GetRegistryKey("Root")), "/"c) & "common/presales.php", "")
        End If
    End Sub

    ''' <summary>
    ''' For a bookmark, the similar-sites search uses its folder's label; for a folder, its own
    ''' label. A bookmark directly under a root therefore searches for that root's name.
    ''' </summary>
    Private Sub mnuSimilarSites_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuBrowseSimilarSites.Click, cmsBrowseSimilar.Click
        If SubscriptionValid() Then
            Try
                If Not Me.tvPopup.SelectedNode Is Nothing Then
                    If Not Me.tvPopup.SelectedNode.Tag Is Nothing Then
                        ShowClusters(Me.tvPopup.SelectedNode.Parent.Text)
                    Else
                        ShowClusters(Me.tvPopup.SelectedNode.Text)
                    End If
                End If
            Catch ex As Exception
                MsgBox(My.Resources.Language.BookmarkNotProperlyFormed, MsgBoxStyle.Exclamation)
            End Try
        Else
            ShowNotice(My.Resources.Language.TrialIntroductionText, 15, AddTrailing(CStr(GetRegistryKey("Root")), "/"c) & "common/presales.php", "")
        End If
    End Sub

    ''' <summary>
    ''' Shows frmProperties modally for a bookmark. A folder has no Tag and gets the not-well-formed
    ''' warning instead.
    ''' </summary>
    Private Sub mnuProperties_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuProperties.Click, cmsProperties.Click
        If Not Me.tvPopup.SelectedNode.FullPath Is Nothing Then
            Try
                Dim objBookmark As BMSBookmark
                Dim objForm As frmProperties = New frmProperties
                objBookmark = CType(Me.tvPopup.SelectedNode.Tag, BMSBookmark)
                If Not objBookmark Is Nothing Then
                    objForm.DisplayInfo(objBookmark)
                    objForm.ShowDialog()
                Else
                    MsgBox(My.Resources.Language.BookmarkNotProperlyFormed, MsgBoxStyle.Exclamation, "Warning")
                    Exit Sub
                End If
            Catch ex As Exception
                MsgBox(My.Resources.Language.BookmarkNotProperlyFormed, MsgBoxStyle.Exclamation)
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Called from the hover, enter, move, focus, click, wheel and key handlers below. Unless a
    ''' close was requested, it cancels any fade, whether an auto-hide fade-out or an opening
    ''' fade-in. It does this by stopping both timers and snapping opacity back to 0.9999.
    ''' </summary>
    Private Sub ResetTimer()
        If Not mCloseRequested Then
            Me.tvPopup.ResumeLayout()
            Me.Opacity = 0.9999
            mdblFrmTransparency = Me.Opacity
            Me.TmrDisplay.Enabled = False
            Me.TmrPopup.Enabled = False
        End If
    End Sub

    ''' <summary>
    ''' Restarts the auto-hide countdown when the pointer leaves, but enables TmrDisplay only when
    ''' the AutoHideSearch option is checked. Either way the shared gintAutoHideDelay is raised to
    ''' at least 20000 ms, so a configured 5000 becomes 20 seconds.
    ''' </summary>
    Private Sub StartTimeout()
        If GetCheckState("AutoHideSearch") = CheckState.Checked Then
            Me.TmrDisplay.Enabled = True
            If gintAutoHideDelay < 20000 Then gintAutoHideDelay = 20000
            Me.TmrDisplay.Interval = gintAutoHideDelay
        Else
            Me.TmrDisplay.Enabled = False
            If gintAutoHideDelay < 20000 Then gintAutoHideDelay = 20000
            Me.TmrDisplay.Interval = gintAutoHideDelay
        End If
    End Sub

    ''' <summary>
    ''' These handlers keep the popup up while the user works in it. Hover, enter, move, focus,
    ''' click, wheel, mouse move and key press call ResetTimer, and leaving the form, tree or search
    ''' box calls StartTimeout.
    ''' </summary>
    Private Sub frmPopup_MouseHover(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.MouseHover
        ResetTimer()
    End Sub

    Private Sub tvPopup_MouseHover(ByVal sender As Object, ByVal e As System.EventArgs) Handles tvPopup.MouseHover
        ResetTimer()
    End Sub

    Private Sub frmPopup_MouseLeave(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.MouseLeave
        StartTimeout()
    End Sub

    Private Sub tvPopup_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles tvPopup.MouseLeave
        StartTimeout()
    End Sub

    Private Sub txtbSearch_MouseHover(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtbSearch.MouseHover
        ResetTimer()
    End Sub

    Private Sub gbTop_MouseHover(ByVal sender As Object, ByVal e As System.EventArgs) Handles gbTop.MouseHover
        ResetTimer()
    End Sub

    Private Sub frmPopup_Move(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Move
        ResetTimer()
    End Sub

    Private Sub frmPopup_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.GotFocus
        ResetTimer()
    End Sub

    Private Sub tvPopup_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles tvPopup.Click
        ResetTimer()
    End Sub

    Private Sub frmPopup_MouseEnter(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.MouseEnter
        ResetTimer()
    End Sub

    Private Sub frmPopup_KeyPress(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles MyBase.KeyPress
        ResetTimer()
    End Sub

    Private Sub txtbSearch_MouseLeave(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtbSearch.MouseLeave
        StartTimeout()
    End Sub

    Private Sub tvPopup_MouseWheel(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles tvPopup.MouseWheel
        ResetTimer()
    End Sub

    Private Sub tvPopup_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles tvPopup.MouseMove
        ResetTimer()
    End Sub

    ''' <summary>
    ''' Only bookmarks can be renamed; editing a folder or root is cancelled before the editor
    ''' opens.
    ''' </summary>
    Private Sub tvPopup_BeforeLabelEdit(ByVal sender As Object, ByVal e As System.Windows.Forms.NodeLabelEditEventArgs) Handles tvPopup.BeforeLabelEdit
        If Me.tvPopup.SelectedNode.Tag Is Nothing Then
            e.CancelEdit = True
        End If
    End Sub

    ''' <summary>
    ''' Commits a rename of a bookmark node. A Nothing label, which the TreeView passes when the
    ''' edit ends without a change, does nothing. Otherwise the label must be non-empty and free of
    ''' the characters Windows forbids in file names, because it becomes the .url file name. A
    ''' rejected label cancels the edit and reopens the editor.
    ''' </summary>
    Private Sub tvPopup_AfterLabelEdit(ByVal sender As Object, ByVal e As NodeLabelEditEventArgs) Handles tvPopup.AfterLabelEdit
        If Not Me.tvPopup.SelectedNode.FullPath Is Nothing Then
            Try
                Dim CurrentBookmark As BMSBookmark = CType(Me.tvPopup.SelectedNode.Tag, BMSBookmark)
                If Not CurrentBookmark Is Nothing Then
                    If Not e.Label Is Nothing Then
                        If e.Label.Length > 0 Then
                            If e.Label.IndexOfAny(New Char() {CChar("\"), CChar("/"), CChar(":"), CChar("*"), CChar("?"), CChar(""""), CChar("<"), CChar(">"), CChar("|")}) = -1 Then
                                Dim OldPath As String
                                Dim sNewPath As String
                                ' EndEdit(False) ends editing and keeps the typed text, before the
                                ' node's Text is overwritten below.
                                e.Node.EndEdit(False)
                                'Strip invalid characters
                                sNewPath = Replace(e.Label, vbCr, "")
                                ' Carriage returns and line feeds are removed from the accepted
                                ' label, so a pasted two-line name becomes one line.
                                sNewPath = Replace(sNewPath, vbLf, "")
                                sNewPath = Replace(sNewPath, vbCrLf, "")
                                sNewPath = Replace(sNewPath, Chr(13) & Chr(10), "")
                                ' The old and new files sit in the same Favorites subfolder and
                                ' differ only by name, so Tech\Old.url becomes Tech\New.url.
                                OldPath = AddTrailing(Environment.GetFolderPath(Environment.SpecialFolder.Favorites), "\"c) & AddTrailing(CurrentBookmark.Path, "\"c) & CurrentBookmark.Name & ".url"
                                Dim NewPath As String = AddTrailing(Environment.GetFolderPath(Environment.SpecialFolder.Favorites), "\"c) & AddTrailing(CurrentBookmark.Path, "\"c) & sNewPath & ".url"
                                Dim NewBookmark As BMSBookmark
                                ' DeepClone gives the renamed entry its own object, and
                                ' CurrentBookmark is left with the old name.
                                NewBookmark = CurrentBookmark.DeepClone
                                NewBookmark.Name = sNewPath
                                Dim OldEntry As String = AddTrailing(CurrentBookmark.Path, "\"c) & CurrentBookmark.Name & CurrentBookmark.URL
                                Dim NewEntry As String = AddTrailing(NewBookmark.Path, "\"c) & NewBookmark.Name & NewBookmark.URL
                                ' The mobBookmarks key changes with the name: for Path Tech, Name
                                ' Old and URL U, the entry moves from Tech\OldU to Tech\NewU. The
                                ' node's Name is updated to the same key so GetNodeByKey and
                                ' NodeExist keep finding it.
                                mobBookmarks.Remove(OldEntry)
                                mobBookmarks(NewEntry) = NewBookmark
                                e.Node.Tag = NewBookmark
                                e.Node.Name = NewEntry
                                e.Node.Text = sNewPath
                                ' When the .url file exists, it is copied to the new name and the
                                ' old one is deleted. File.Copy throws an IOException if the new
                                ' name is taken; that message is shown and the old file stays in
                                ' place. In either case gblnSyncCurrent is cleared, so the next
                                ' close starts a synchronisation.
                                If IO.File.Exists(OldPath) Then
                                    Try
                                        IO.File.Copy(OldPath, NewPath)
                                        IO.File.Delete(OldPath)
                                    Catch ex As IO.IOException
                                        MsgBox(ex.Message.ToString())
                                    End Try
                                    gblnSyncCurrent = False
                                Else
                                    ' Without a file, Synchronizer writes the bookmarks, the state
                                    ' machine moves straight to SYNC and the node's highlight
                                    ' colours are reset.
                                    Synchronizer.StopFSWatchers()
                                    Synchronizer.WriteBookmarks()
                                    gintState = State.SYNC
                                    ConfigTimers()
                                    e.Node.BackColor = System.Drawing.SystemColors.Window
                                    e.Node.ForeColor = System.Drawing.SystemColors.MenuText
                                End If
                            Else
                                ' The edit is cancelled and BeginEdit reopens the editor on the
                                ' same node so the user can correct the text.
                                e.CancelEdit = True
                                MessageBox.Show("Invalid tree node label." & vbCr & "The invalid characters are: '\','/', ':', '?', '""""', '<', '>', '|'", "Node Label Edit")
                                e.Node.BeginEdit()
                            End If
                        Else
                            e.CancelEdit = True
                            MessageBox.Show("Invalid tree node label." & vbCr & _
                               "The label cannot be blank", "Node Label Edit")
                            e.Node.BeginEdit()
                        End If
                    End If
                End If
            Catch ex As Exception
                Throw ex
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Each time the form becomes visible, it re-enables ResetTimer by clearing mCloseRequested and
    ''' resets the search box to its grey placeholder.
    ''' </summary>
    Private Sub frmPopup_VisibleChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.VisibleChanged
        Try
            If Me.Visible Then
                mCloseRequested = False
                Me.txtbSearch.Text = "<" & My.Resources.Language.Search & ">"
                Me.txtbSearch.ForeColor = Color.DarkGray
            End If
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    Private Sub tvPopup_DragEnter(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles tvPopup.DragEnter
        ' See if the data is in the custom format.
        If e.Data.GetDataPresent("System.Windows.Forms.TreeNode", True) Then
            ' Data is in the custom format. Allow it to be 
            ' moved.
            e.Effect = System.Windows.Forms.DragDropEffects.Move
        Else
            ' Data is not in the custom format. Do not allow it
            ' to be moved.
            e.Effect = System.Windows.Forms.DragDropEffects.None
        End If
    End Sub

    Private Sub tvPopup_DragOver(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles tvPopup.DragOver
        ' Check for the custom TreeNode format, and break
        ' if the data is not in this format.
        If Not e.Data.GetDataPresent("System.Windows.Forms.TreeNode", True) Then
            Return
        End If

        ' Convert sender to a TreeView.
        Dim tree As System.Windows.Forms.TreeView = CType(sender, System.Windows.Forms.TreeView)

        ' Adjust the drag location to a TreeView local location.
        Dim oldLocation As New System.Drawing.Point(e.X, e.Y)
        Dim newLocation As System.Drawing.Point = CType(sender, System.Windows.Forms.TreeView).PointToClient(oldLocation)

        ' Select the node as the location changes.
        Dim targetNode As System.Windows.Forms.TreeNode = tree.GetNodeAt(newLocation)
        If Not (tree.SelectedNode Is targetNode) Then
            ' The node under the pointer becomes SelectedNode, which tvPopup_DragDrop later uses
            ' as the drop target.
            tree.SelectedNode = targetNode

            ' Verify that the target Node is not a child of the source Node.
            Dim sourceNode As System.Windows.Forms.TreeNode = _
               CType(e.Data.GetData("System.Windows.Forms.TreeNode"), System.Windows.Forms.TreeNode)
            While Not (targetNode Is Nothing)
                If targetNode Is sourceNode Then
                    ' The Node is not allowed to be dropped here so set the effects to none.
                    e.Effect = System.Windows.Forms.DragDropEffects.None
                    Return
                    ' Else compare the parent the node with the source node.
                Else
                    targetNode = targetNode.Parent
                End If
            End While
        End If

        ' The Node being dragged is not dropped on itself or
        ' on one of its descendants, so allow it to be moved.
        e.Effect = System.Windows.Forms.DragDropEffects.Move
    End Sub

    ''' <summary>
    ''' Clicking the sorted column flips its order, and another column sorts ascending. Failures are
    ''' swallowed, leaving the list as it was.
    ''' </summary>
    Private Sub LVSearch_ColumnClick(ByVal sender As Object, ByVal e As ColumnClickEventArgs) Handles LVSearch.ColumnClick
        ' Perform the following when a column header is clicked. 

        Try
            ' Determine if the clicked column is already the column that is  
            ' being sorted. 
            If (e.Column = lvwColumnSorter.SortColumn) Then
                ' Reverse the current sort direction for this column.
                If (lvwColumnSorter.Order = SortOrder.Ascending) Then
                    lvwColumnSorter.Order = SortOrder.Descending
                Else
                    lvwColumnSorter.Order = SortOrder.Ascending
                End If
            Else
                ' Set the column number that is to be sorted; default to ascending. 
                lvwColumnSorter.SortColumn = e.Column
                lvwColumnSorter.Order = SortOrder.Ascending
            End If

            ' Perform the sort with these new sort options. 
            LVSearch.Sort()
        Catch ex As Exception
        End Try

    End Sub

    ''' <summary>
    ''' Opens the URL of LVSearch's focused row. With no focused item, the Nothing reference throws
    ''' and the exception is rethrown.
    ''' </summary>
    Private Sub LVSearch_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles LVSearch.DoubleClick
        Dim lst As System.Windows.Forms.ListViewItem
        Dim strFavPath As String = ""
        If Not Me.LVSearch Is Nothing Then
            Try
                Dim Bookmark As New BMSBookmark
                lst = Me.LVSearch.FocusedItem
                Bookmark = CType(lst.Tag, BMSBookmark)
                OpenDocument(Bookmark.URL.ToString)
            Catch ex As Exception
                Throw ex
            End Try
        Else
        End If
    End Sub

    ''' <summary>
    ''' Context-menu counterpart of LVSearch_DoubleClick, with the same behaviour.
    ''' </summary>
    Private Sub OpenToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OpenToolStripMenuItem.Click
        Dim lst As System.Windows.Forms.ListViewItem
        Dim strFavPath As String = ""
        If Not Me.LVSearch Is Nothing Then
            Try
                Dim Bookmark As New BMSBookmark
                lst = Me.LVSearch.FocusedItem
                Bookmark = CType(lst.Tag, BMSBookmark)
                OpenDocument(Bookmark.URL.ToString)
            Catch ex As Exception
                Throw ex
            End Try
        Else

        End If
    End Sub

    ''' <summary>
    ''' Highlights the focused result's bookmark in the tree through LocateTreeviewBookmark. A
    ''' failure is logged and rethrown.
    ''' </summary>
    Private Sub LocateToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles LocateToolStripMenuItem.Click
        Dim lst As System.Windows.Forms.ListViewItem
        Dim strFavPath As String = ""
        tvPopup.BeginUpdate()
        If Not Me.LVSearch Is Nothing Then
            Try
                Dim Bookmark As New BMSBookmark
                lst = Me.LVSearch.FocusedItem
                Bookmark = CType(lst.Tag, BMSBookmark)
                LocateTreeviewBookmark(Bookmark, tvPopup.Nodes)
            Catch ex As Exception
                LogIT("frmPopup.LocateToolStripMenuItem (Exception) " & ex.Message, EventLogEntryType.Error)
                Throw ex
            End Try
        End If
        tvPopup.EndUpdate()
    End Sub

    ''' <summary>
    ''' Adds one bookmark for UpdateSearchTree, using the current default browser's images. If a
    ''' node named after the bookmark's Path plus a trailing backslash exists, the bookmark is added
    ''' under it without the sort prefix. Otherwise the path is split and CreateNodes builds it
    ''' under Nodes(0) with the prefix, which UpdateSearchTree strips after sorting. Exceptions are
    ''' swallowed.
    ''' </summary>
    Private Function AddBookmark(ByVal bookmark As BMSBookmark) As Boolean
        Dim Nodes() As String
        Dim childnode As TreeNode
        Dim tmpNode As TreeNode
        Dim arrLevel As ArrayList
        Dim strKey As String
        Dim strName As String
        Dim strURL As String
        Dim strPath As String

        childnode = New TreeNode
        tmpNode = New TreeNode
        ' CreateNodes reads the bookmark from this shared field, so it is set before anything
        ' else.
        BookmarkNode = bookmark

        Select Case gintDefaultBrowser
            Case BrowserType.IE
                mFolderClosedImage = BrowserCustomImage.IEFolderClosed
                mFolderOpenImage = BrowserCustomImage.IEFolderOpen
                mBookmarkImage = BrowserCustomImage.IEBookmark
            Case BrowserType.Mozilla
                mFolderClosedImage = BrowserCustomImage.MZFolderClosed
                mFolderOpenImage = BrowserCustomImage.MZFolderOpen
                mBookmarkImage = BrowserCustomImage.MZBookmark
            Case BrowserType.Netscape
                mFolderClosedImage = BrowserCustomImage.NSFolderClosed
                mFolderOpenImage = BrowserCustomImage.NSFolderOpen
                mBookmarkImage = BrowserCustomImage.NSBookmark
            Case BrowserType.Opera
                mFolderClosedImage = BrowserCustomImage.OPFolderClosed
                mFolderOpenImage = BrowserCustomImage.OPFolderOpen
                mBookmarkImage = BrowserCustomImage.OPBookmark
            Case BrowserType.Firefox
                mFolderClosedImage = BrowserCustomImage.FFFolderClosed
                mFolderOpenImage = BrowserCustomImage.FFFolderOpen
                mBookmarkImage = BrowserCustomImage.FFBookmark
        End Select

        Try


            childnode = GetNodeByKey(AddTrailing(bookmark.Path, "\"c))

            ' parent node doesn't exist yet
            If childnode Is Nothing Then
                Nodes = Nothing
                arrLevel = New ArrayList
                strKey = ""
                strName = bookmark.Name
                strURL = bookmark.URL
                strPath = bookmark.Path
                arrLevel.Clear()
                If strPath.Equals("\") Then
                    arrLevel.Add("")
                Else
                    arrLevel.AddRange(strPath.Split(CChar("\")))
                End If
                ' The path is built from the Favorites root.
                CreateNodes(tvPopup.Nodes(0), arrLevel)

            Else ' parent node is present

                tmpNode = childnode.Nodes.Add(BookmarkNode.Name)
                tmpNode.Name = AddTrailing(BookmarkNode.Path, "\"c) & BookmarkNode.Name & BookmarkNode.URL
                If GetIconIndex(tmpNode) > -1 Then
                    tmpNode.SelectedImageIndex = GetIconIndex(tmpNode)
                    tmpNode.ImageIndex = GetIconIndex(tmpNode)
                Else
                    tmpNode.SelectedImageIndex = mBookmarkImage
                    tmpNode.ImageIndex = mBookmarkImage
                End If
                tmpNode.ForeColor = oForeColor
                tmpNode.Tag = BookmarkNode
                tmpNode.ToolTipText = BookmarkNode.URL.ToString
                If BookmarkNode.URL = vbNullString Then tmpNode.BackColor = Color.LightPink
                Return True
            End If

        Catch ex As Exception
        End Try
    End Function

    ''' <summary>
    ''' Applies queued changes to the existing tree instead of rebuilding it. Entries in
    ''' mobAddBookmarks whose key is not yet a node name are added, and entries in
    ''' mobDeleteBookmarks whose key is found are removed. Everything runs in one BeginUpdate batch
    ''' that the Finally block always closes, and an exception is logged as a warning instead of
    ''' rethrown.
    ''' </summary>
    Public Sub UpdateSearchTree()
        Dim dict As DictionaryEntry
        Dim key As String
        Dim blnNodesAdded As Boolean = False
        Dim item As String
        Dim tmpNode As TreeNode
        Try
            tvPopup.BeginUpdate()
            For Each dict In mobAddBookmarks
                BookmarkNode = DirectCast(dict.Value, BMSBookmark)
                ' The dictionary key is compared with node names, so it has to use the same Path\
                ' + Name + URL form that CreateNodes gives bookmark nodes.
                If Not NodeExist(CStr(dict.Key)) Then
                    AddBookmark(BookmarkNode)
                    blnNodesAdded = True
                End If
            Next
            For Each dict In mobDeleteBookmarks
                BookmarkNode = DirectCast(dict.Value, BMSBookmark)
                If NodeExist(CStr(dict.Key)) Then
                    tmpNode = GetNodeByKey(CStr(dict.Key))
                    ' When the bookmark is its folder's only child, the folder is removed with it;
                    ' only one level of empty folder is pruned, and a root node stays.
                    If tmpNode.Parent.Nodes.Count > 1 OrElse tmpNode.Parent.Parent Is Nothing Then
                        tmpNode.Remove()
                    Else
                        tmpNode.Parent.Remove()
                    End If
                End If
            Next
            ' After additions, the whole tree is prefixed, sorted and stripped. During Sort every
            ' bookmark label starts with chrSortCode, so bookmarks order by that character against
            ' folder labels. The prefix is gone again before EndUpdate lets the tree repaint.
            If blnNodesAdded Then
                AddSortCode(Me.tvPopup.Nodes)
                tvPopup.Sort()
                RemoveSortCode(Me.tvPopup.Nodes)
            End If
        Catch ex As Exception
            LogIT("frmPopup.UpdateSearchTree (Exception) " & ex.Message, EventLogEntryType.Warning)

        Finally
            tvPopup.EndUpdate()
        End Try
    End Sub

End Class
