Partial Class frmPopup
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    Friend WithEvents tvPopup As System.Windows.Forms.TreeView

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer
    Friend WithEvents ImageList1 As System.Windows.Forms.ImageList
    Friend WithEvents mnuOpenLink As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem1 As System.Windows.Forms.MenuItem
    Friend WithEvents gbTop As System.Windows.Forms.GroupBox
    Friend WithEvents btnSearch As System.Windows.Forms.Button
    Friend WithEvents chkbSearchInURIS As System.Windows.Forms.CheckBox
    Friend WithEvents txtbSearch As System.Windows.Forms.TextBox
    Friend WithEvents TmrDisplay As System.Windows.Forms.Timer
    Friend WithEvents TmrPopup As System.Windows.Forms.Timer
    Friend WithEvents MenuItem3 As System.Windows.Forms.MenuItem
    Friend WithEvents mnuValidate As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem2 As System.Windows.Forms.MenuItem
    Friend WithEvents mnuRename As System.Windows.Forms.MenuItem
    Friend WithEvents mnuDelete As System.Windows.Forms.MenuItem
    Friend WithEvents ContextMenu1 As System.Windows.Forms.ContextMenu
    Friend WithEvents mnuProperties As System.Windows.Forms.MenuItem
    Friend WithEvents mnuWhois As System.Windows.Forms.MenuItem
    Friend WithEvents mnuArchive As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem4 As System.Windows.Forms.MenuItem
    Friend WithEvents mnuBrowseSimilarSites As System.Windows.Forms.MenuItem
    Friend WithEvents mnuCollapse As System.Windows.Forms.MenuItem
    Friend WithEvents mnuExpand As System.Windows.Forms.MenuItem
    Friend WithEvents SplitContainer As System.Windows.Forms.SplitContainer
    Friend WithEvents gbSearch As System.Windows.Forms.GroupBox
    Friend WithEvents LVSearch As System.Windows.Forms.ListView
    Friend WithEvents chName As System.Windows.Forms.ColumnHeader
    Friend WithEvents chLocation As System.Windows.Forms.ColumnHeader
    Friend WithEvents chPath As System.Windows.Forms.ColumnHeader
    Friend WithEvents cmsLVSearch As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents OpenToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents LocateToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuResetView As System.Windows.Forms.MenuItem
    Friend WithEvents cmsTVPopup As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents cmsOpenLink As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents cmsValidate As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator2 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents cmsRename As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents cmsDelete As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator4 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents cmsProperties As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents cmsWhoIs As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents cmsInternetArchive As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents cmsBrowseSimilar As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator5 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents cmsResetWindow As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents cmsCollapseAll As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents cmsExpandAll As System.Windows.Forms.ToolStripMenuItem

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmPopup))
        Me.SplitContainer = New System.Windows.Forms.SplitContainer()
        Me.tvPopup = New System.Windows.Forms.TreeView()
        Me.cmsTVPopup = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.cmsOpenLink = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.cmsValidate = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator2 = New System.Windows.Forms.ToolStripSeparator()
        Me.cmsRename = New System.Windows.Forms.ToolStripMenuItem()
        Me.cmsDelete = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator4 = New System.Windows.Forms.ToolStripSeparator()
        Me.cmsProperties = New System.Windows.Forms.ToolStripMenuItem()
        Me.cmsWhoIs = New System.Windows.Forms.ToolStripMenuItem()
        Me.cmsInternetArchive = New System.Windows.Forms.ToolStripMenuItem()
        Me.cmsBrowseSimilar = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator5 = New System.Windows.Forms.ToolStripSeparator()
        Me.cmsResetWindow = New System.Windows.Forms.ToolStripMenuItem()
        Me.cmsCollapseAll = New System.Windows.Forms.ToolStripMenuItem()
        Me.cmsExpandAll = New System.Windows.Forms.ToolStripMenuItem()
        Me.ImageList1 = New System.Windows.Forms.ImageList(Me.components)
        Me.LVSearch = New System.Windows.Forms.ListView()
        Me.chName = New System.Windows.Forms.ColumnHeader()
        Me.chLocation = New System.Windows.Forms.ColumnHeader()
        Me.chPath = New System.Windows.Forms.ColumnHeader()
        Me.cmsLVSearch = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.OpenToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.LocateToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ContextMenu1 = New System.Windows.Forms.ContextMenu()
        Me.mnuOpenLink = New System.Windows.Forms.MenuItem()
        Me.MenuItem1 = New System.Windows.Forms.MenuItem()
        Me.mnuValidate = New System.Windows.Forms.MenuItem()
        Me.MenuItem3 = New System.Windows.Forms.MenuItem()
        Me.mnuRename = New System.Windows.Forms.MenuItem()
        Me.mnuDelete = New System.Windows.Forms.MenuItem()
        Me.MenuItem2 = New System.Windows.Forms.MenuItem()
        Me.mnuProperties = New System.Windows.Forms.MenuItem()
        Me.mnuWhois = New System.Windows.Forms.MenuItem()
        Me.mnuArchive = New System.Windows.Forms.MenuItem()
        Me.mnuBrowseSimilarSites = New System.Windows.Forms.MenuItem()
        Me.MenuItem4 = New System.Windows.Forms.MenuItem()
        Me.mnuResetView = New System.Windows.Forms.MenuItem()
        Me.mnuCollapse = New System.Windows.Forms.MenuItem()
        Me.mnuExpand = New System.Windows.Forms.MenuItem()
        Me.gbTop = New System.Windows.Forms.GroupBox()
        Me.chkbSearchInURIS = New System.Windows.Forms.CheckBox()
        Me.btnSearch = New System.Windows.Forms.Button()
        Me.txtbSearch = New System.Windows.Forms.TextBox()
        Me.TmrDisplay = New System.Windows.Forms.Timer(Me.components)
        Me.TmrPopup = New System.Windows.Forms.Timer(Me.components)
        Me.gbSearch = New System.Windows.Forms.GroupBox()
        Me.SplitContainer.Panel1.SuspendLayout()
        Me.SplitContainer.Panel2.SuspendLayout()
        Me.SplitContainer.SuspendLayout()
        Me.cmsTVPopup.SuspendLayout()
        Me.cmsLVSearch.SuspendLayout()
        Me.gbTop.SuspendLayout()
        Me.gbSearch.SuspendLayout()
        Me.SuspendLayout()
        '
        'SplitContainer
        '
        resources.ApplyResources(Me.SplitContainer, "SplitContainer")
        Me.SplitContainer.Name = "SplitContainer"
        '
        'SplitContainer.Panel1
        '
        Me.SplitContainer.Panel1.Controls.Add(Me.tvPopup)
        '
        'SplitContainer.Panel2
        '
        Me.SplitContainer.Panel2.Controls.Add(Me.LVSearch)
        '
        'tvPopup
        '
        Me.tvPopup.ContextMenuStrip = Me.cmsTVPopup
        resources.ApplyResources(Me.tvPopup, "tvPopup")
        Me.tvPopup.ImageList = Me.ImageList1
        Me.tvPopup.ItemHeight = 16
        Me.tvPopup.LabelEdit = True
        Me.tvPopup.LineColor = System.Drawing.Color.Silver
        Me.tvPopup.Name = "tvPopup"
        Me.tvPopup.ShowNodeToolTips = True
        Me.tvPopup.ShowRootLines = False
        Me.tvPopup.Sorted = True
        '
        'cmsTVPopup
        '
        Me.cmsTVPopup.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.cmsOpenLink, Me.ToolStripSeparator1, Me.cmsValidate, Me.ToolStripSeparator2, Me.cmsRename, Me.cmsDelete, Me.ToolStripSeparator4, Me.cmsProperties, Me.cmsWhoIs, Me.cmsInternetArchive, Me.cmsBrowseSimilar, Me.ToolStripSeparator5, Me.cmsResetWindow, Me.cmsCollapseAll, Me.cmsExpandAll})
        Me.cmsTVPopup.Name = "cmsTVPopup"
        resources.ApplyResources(Me.cmsTVPopup, "cmsTVPopup")
        '
        'cmsOpenLink
        '
        Me.cmsOpenLink.Image = My.Resources.Resources.openfolder2
        resources.ApplyResources(Me.cmsOpenLink, "cmsOpenLink")
        Me.cmsOpenLink.Name = "cmsOpenLink"
        '
        'ToolStripSeparator1
        '
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        resources.ApplyResources(Me.ToolStripSeparator1, "ToolStripSeparator1")
        '
        'cmsValidate
        '
        Me.cmsValidate.Image = My.Resources.Resources.check
        resources.ApplyResources(Me.cmsValidate, "cmsValidate")
        Me.cmsValidate.Name = "cmsValidate"
        '
        'ToolStripSeparator2
        '
        Me.ToolStripSeparator2.Name = "ToolStripSeparator2"
        resources.ApplyResources(Me.ToolStripSeparator2, "ToolStripSeparator2")
        '
        'cmsRename
        '
        Me.cmsRename.Name = "cmsRename"
        resources.ApplyResources(Me.cmsRename, "cmsRename")
        '
        'cmsDelete
        '
        Me.cmsDelete.Image = My.Resources.Resources.Delete
        resources.ApplyResources(Me.cmsDelete, "cmsDelete")
        Me.cmsDelete.Name = "cmsDelete"
        '
        'ToolStripSeparator4
        '
        Me.ToolStripSeparator4.Name = "ToolStripSeparator4"
        resources.ApplyResources(Me.ToolStripSeparator4, "ToolStripSeparator4")
        '
        'cmsProperties
        '
        Me.cmsProperties.Image = My.Resources.Resources.properties21
        resources.ApplyResources(Me.cmsProperties, "cmsProperties")
        Me.cmsProperties.Name = "cmsProperties"
        '
        'cmsWhoIs
        '
        Me.cmsWhoIs.Image = My.Resources.Resources.WhoIs3
        resources.ApplyResources(Me.cmsWhoIs, "cmsWhoIs")
        Me.cmsWhoIs.Name = "cmsWhoIs"
        '
        'cmsInternetArchive
        '
        Me.cmsInternetArchive.Image = My.Resources.Resources.waybackmachine2
        resources.ApplyResources(Me.cmsInternetArchive, "cmsInternetArchive")
        Me.cmsInternetArchive.Name = "cmsInternetArchive"
        '
        'cmsBrowseSimilar
        '
        Me.cmsBrowseSimilar.Image = My.Resources.Resources.users
        resources.ApplyResources(Me.cmsBrowseSimilar, "cmsBrowseSimilar")
        Me.cmsBrowseSimilar.Name = "cmsBrowseSimilar"
        '
        'ToolStripSeparator5
        '
        Me.ToolStripSeparator5.Name = "ToolStripSeparator5"
        resources.ApplyResources(Me.ToolStripSeparator5, "ToolStripSeparator5")
        '
        'cmsResetWindow
        '
        Me.cmsResetWindow.Image = My.Resources.Resources.reset2
        resources.ApplyResources(Me.cmsResetWindow, "cmsResetWindow")
        Me.cmsResetWindow.Name = "cmsResetWindow"
        '
        'cmsCollapseAll
        '
        Me.cmsCollapseAll.Name = "cmsCollapseAll"
        resources.ApplyResources(Me.cmsCollapseAll, "cmsCollapseAll")
        '
        'cmsExpandAll
        '
        Me.cmsExpandAll.Name = "cmsExpandAll"
        resources.ApplyResources(Me.cmsExpandAll, "cmsExpandAll")
        '
        'ImageList1
        '
        Me.ImageList1.ImageStream = CType(resources.GetObject("ImageList1.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ImageList1.TransparentColor = System.Drawing.Color.Transparent
        Me.ImageList1.Images.SetKeyName(0, "")
        Me.ImageList1.Images.SetKeyName(1, "ie_closed2.ico")
        Me.ImageList1.Images.SetKeyName(2, "ie_closed2.ico")
        Me.ImageList1.Images.SetKeyName(3, "")
        Me.ImageList1.Images.SetKeyName(4, "")
        Me.ImageList1.Images.SetKeyName(5, "")
        Me.ImageList1.Images.SetKeyName(6, "")
        Me.ImageList1.Images.SetKeyName(7, "")
        Me.ImageList1.Images.SetKeyName(8, "")
        Me.ImageList1.Images.SetKeyName(9, "")
        Me.ImageList1.Images.SetKeyName(10, "")
        Me.ImageList1.Images.SetKeyName(11, "")
        Me.ImageList1.Images.SetKeyName(12, "")
        Me.ImageList1.Images.SetKeyName(13, "")
        Me.ImageList1.Images.SetKeyName(14, "")
        Me.ImageList1.Images.SetKeyName(15, "")
        Me.ImageList1.Images.SetKeyName(16, "SubClosed.ico")
        Me.ImageList1.Images.SetKeyName(17, "SubOpen.ico")
        '
        'LVSearch
        '
        Me.LVSearch.Activation = System.Windows.Forms.ItemActivation.OneClick
        Me.LVSearch.AllowColumnReorder = True
        Me.LVSearch.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.chName, Me.chLocation, Me.chPath})
        Me.LVSearch.ContextMenuStrip = Me.cmsLVSearch
        resources.ApplyResources(Me.LVSearch, "LVSearch")
        Me.LVSearch.FullRowSelect = True
        Me.LVSearch.MultiSelect = False
        Me.LVSearch.Name = "LVSearch"
        Me.LVSearch.ShowItemToolTips = True
        Me.LVSearch.Sorting = System.Windows.Forms.SortOrder.Ascending
        Me.LVSearch.UseCompatibleStateImageBehavior = False
        Me.LVSearch.View = System.Windows.Forms.View.Details
        '
        'chName
        '
        resources.ApplyResources(Me.chName, "chName")
        '
        'chLocation
        '
        resources.ApplyResources(Me.chLocation, "chLocation")
        '
        'chPath
        '
        resources.ApplyResources(Me.chPath, "chPath")
        '
        'cmsLVSearch
        '
        Me.cmsLVSearch.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.OpenToolStripMenuItem, Me.LocateToolStripMenuItem})
        Me.cmsLVSearch.Name = "cmsLVSearch"
        resources.ApplyResources(Me.cmsLVSearch, "cmsLVSearch")
        '
        'OpenToolStripMenuItem
        '
        Me.OpenToolStripMenuItem.Image = My.Resources.Resources.openfolder2
        resources.ApplyResources(Me.OpenToolStripMenuItem, "OpenToolStripMenuItem")
        Me.OpenToolStripMenuItem.Name = "OpenToolStripMenuItem"
        '
        'LocateToolStripMenuItem
        '
        Me.LocateToolStripMenuItem.Image = My.Resources.Resources.find3
        resources.ApplyResources(Me.LocateToolStripMenuItem, "LocateToolStripMenuItem")
        Me.LocateToolStripMenuItem.Name = "LocateToolStripMenuItem"
        '
        'ContextMenu1
        '
        Me.ContextMenu1.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mnuOpenLink, Me.MenuItem1, Me.mnuValidate, Me.MenuItem3, Me.mnuRename, Me.mnuDelete, Me.MenuItem2, Me.mnuProperties, Me.mnuWhois, Me.mnuArchive, Me.mnuBrowseSimilarSites, Me.MenuItem4, Me.mnuResetView, Me.mnuCollapse, Me.mnuExpand})
        '
        'mnuOpenLink
        '
        Me.mnuOpenLink.DefaultItem = True
        Me.mnuOpenLink.Index = 0
        resources.ApplyResources(Me.mnuOpenLink, "mnuOpenLink")
        '
        'MenuItem1
        '
        Me.MenuItem1.Index = 1
        resources.ApplyResources(Me.MenuItem1, "MenuItem1")
        '
        'mnuValidate
        '
        Me.mnuValidate.Index = 2
        resources.ApplyResources(Me.mnuValidate, "mnuValidate")
        '
        'MenuItem3
        '
        Me.MenuItem3.Index = 3
        resources.ApplyResources(Me.MenuItem3, "MenuItem3")
        '
        'mnuRename
        '
        Me.mnuRename.Index = 4
        resources.ApplyResources(Me.mnuRename, "mnuRename")
        '
        'mnuDelete
        '
        Me.mnuDelete.Index = 5
        resources.ApplyResources(Me.mnuDelete, "mnuDelete")
        '
        'MenuItem2
        '
        Me.MenuItem2.Index = 6
        resources.ApplyResources(Me.MenuItem2, "MenuItem2")
        '
        'mnuProperties
        '
        Me.mnuProperties.Index = 7
        resources.ApplyResources(Me.mnuProperties, "mnuProperties")
        '
        'mnuWhois
        '
        Me.mnuWhois.Index = 8
        resources.ApplyResources(Me.mnuWhois, "mnuWhois")
        '
        'mnuArchive
        '
        Me.mnuArchive.Index = 9
        resources.ApplyResources(Me.mnuArchive, "mnuArchive")
        '
        'mnuBrowseSimilarSites
        '
        Me.mnuBrowseSimilarSites.Index = 10
        resources.ApplyResources(Me.mnuBrowseSimilarSites, "mnuBrowseSimilarSites")
        '
        'MenuItem4
        '
        Me.MenuItem4.Index = 11
        resources.ApplyResources(Me.MenuItem4, "MenuItem4")
        '
        'mnuResetView
        '
        Me.mnuResetView.Index = 12
        resources.ApplyResources(Me.mnuResetView, "mnuResetView")
        '
        'mnuCollapse
        '
        Me.mnuCollapse.Index = 13
        resources.ApplyResources(Me.mnuCollapse, "mnuCollapse")
        '
        'mnuExpand
        '
        Me.mnuExpand.Index = 14
        resources.ApplyResources(Me.mnuExpand, "mnuExpand")
        '
        'gbTop
        '
        Me.gbTop.BackColor = System.Drawing.SystemColors.Control
        Me.gbTop.Controls.Add(Me.chkbSearchInURIS)
        Me.gbTop.Controls.Add(Me.btnSearch)
        Me.gbTop.Controls.Add(Me.txtbSearch)
        resources.ApplyResources(Me.gbTop, "gbTop")
        Me.gbTop.Name = "gbTop"
        Me.gbTop.TabStop = False
        '
        'chkbSearchInURIS
        '
        resources.ApplyResources(Me.chkbSearchInURIS, "chkbSearchInURIS")
        Me.chkbSearchInURIS.Name = "chkbSearchInURIS"
        Me.chkbSearchInURIS.UseVisualStyleBackColor = True
        '
        'btnSearch
        '
        resources.ApplyResources(Me.btnSearch, "btnSearch")
        Me.btnSearch.Name = "btnSearch"
        Me.btnSearch.UseVisualStyleBackColor = True
        '
        'txtbSearch
        '
        Me.txtbSearch.ForeColor = System.Drawing.Color.Gray
        resources.ApplyResources(Me.txtbSearch, "txtbSearch")
        Me.txtbSearch.Name = "txtbSearch"
        '
        'TmrDisplay
        '
        Me.TmrDisplay.Interval = 10000
        '
        'TmrPopup
        '
        Me.TmrPopup.Interval = 200
        '
        'gbSearch
        '
        Me.gbSearch.Controls.Add(Me.SplitContainer)
        resources.ApplyResources(Me.gbSearch, "gbSearch")
        Me.gbSearch.Name = "gbSearch"
        Me.gbSearch.TabStop = False
        '
        'frmPopup
        '
        resources.ApplyResources(Me, "$this")
        Me.AutoValidate = System.Windows.Forms.AutoValidate.EnablePreventFocusChange
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.Controls.Add(Me.gbSearch)
        Me.Controls.Add(Me.gbTop)
        Me.DoubleBuffered = True
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.SizableToolWindow
        Me.Name = "frmPopup"
        Me.Opacity = 0.99999R
        Me.ShowInTaskbar = False
        Me.TopMost = True
        Me.SplitContainer.Panel1.ResumeLayout(False)
        Me.SplitContainer.Panel2.ResumeLayout(False)
        Me.SplitContainer.ResumeLayout(False)
        Me.cmsTVPopup.ResumeLayout(False)
        Me.cmsLVSearch.ResumeLayout(False)
        Me.gbTop.ResumeLayout(False)
        Me.gbTop.PerformLayout()
        Me.gbSearch.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
End Class
