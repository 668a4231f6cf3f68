Partial Public Class frmSettings
    Inherits System.Windows.Forms.Form

    Public Sub New()
        MyBase.New()
        InitializeComponent()
    End Sub

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    Private components As System.ComponentModel.IContainer

    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents nudDelayTime As System.Windows.Forms.NumericUpDown
    Friend WithEvents gbLanguage As System.Windows.Forms.GroupBox
    Friend WithEvents cboLanguage As System.Windows.Forms.ComboBox
    Friend WithEvents Label16 As System.Windows.Forms.Label
    Friend WithEvents btnConfigProxy As System.Windows.Forms.Button
    Friend WithEvents tabServer As System.Windows.Forms.TabPage
    Friend WithEvents GroupBox4 As System.Windows.Forms.GroupBox
    Friend WithEvents cboServer As System.Windows.Forms.ComboBox
    Friend WithEvents Label20 As System.Windows.Forms.Label
    Friend WithEvents Label21 As System.Windows.Forms.Label
    Friend WithEvents lblURI As System.Windows.Forms.Label
    Friend WithEvents txtbURI As System.Windows.Forms.TextBox
    Friend WithEvents pbViewIEDir As System.Windows.Forms.PictureBox
    Friend WithEvents pbViewOPDir As System.Windows.Forms.PictureBox
    Friend WithEvents pbViewFFDir As System.Windows.Forms.PictureBox
    Friend WithEvents pbViewMZDir As System.Windows.Forms.PictureBox
    Friend WithEvents pbViewNSDir As System.Windows.Forms.PictureBox
    Friend WithEvents nudSyncInterval As System.Windows.Forms.NumericUpDown
    Friend WithEvents gbSyncInterval As System.Windows.Forms.GroupBox
    Friend WithEvents Label18 As System.Windows.Forms.Label
    Friend WithEvents gbServer As System.Windows.Forms.GroupBox
    Friend WithEvents llServerSyncInfo As System.Windows.Forms.LinkLabel
    Friend WithEvents llBrowserInfo As System.Windows.Forms.LinkLabel
    Friend WithEvents Label17 As System.Windows.Forms.Label
    Friend WithEvents GroupBox5 As System.Windows.Forms.GroupBox
    Friend WithEvents Label19 As System.Windows.Forms.Label
    Friend WithEvents ckbShowColumns As System.Windows.Forms.CheckBox
    Friend WithEvents lblPUProgress As System.Windows.Forms.Label
    Friend WithEvents txtbResponse As System.Windows.Forms.Label
    Friend WithEvents lblPath As System.Windows.Forms.Label
    Friend WithEvents lblView As System.Windows.Forms.Label
    Friend WithEvents tctlSettings As System.Windows.Forms.TabControl
    Friend WithEvents tabBrowsers As System.Windows.Forms.TabPage
    Friend WithEvents btnClose As System.Windows.Forms.Button
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents ImageList1 As System.Windows.Forms.ImageList
    Friend WithEvents tabAccount As System.Windows.Forms.TabPage
    Friend WithEvents tabConnection As System.Windows.Forms.TabPage
    Friend WithEvents tabDisplay As System.Windows.Forms.TabPage
    Friend WithEvents gbxAccountInformation As System.Windows.Forms.GroupBox
    Friend WithEvents lblEmail As System.Windows.Forms.Label
    Friend WithEvents lblSubscriptionExpires As System.Windows.Forms.Label
    Friend WithEvents lblLicense As System.Windows.Forms.Label
    Friend WithEvents lblBookmarks As System.Windows.Forms.Label
    Friend WithEvents txtbEmailAddress As System.Windows.Forms.TextBox
    Friend WithEvents txtbSubscriptionExpires As System.Windows.Forms.TextBox
    Friend WithEvents txtbLicense As System.Windows.Forms.TextBox
    Friend WithEvents txtbIEBookmarksCount As System.Windows.Forms.TextBox
    Friend WithEvents Line1 As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents lklUpdateProfile As System.Windows.Forms.LinkLabel
    Friend WithEvents lklChangeAccount As System.Windows.Forms.LinkLabel
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents ckbInternetExplorer As System.Windows.Forms.CheckBox
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents cboProxySettings As System.Windows.Forms.ComboBox
    Friend WithEvents txtbAddress As System.Windows.Forms.TextBox
    Friend WithEvents txtbPort As System.Windows.Forms.TextBox
    Friend WithEvents btnTestConnection As System.Windows.Forms.Button
    Friend WithEvents lblPort As System.Windows.Forms.Label
    Friend WithEvents GroupBox3 As System.Windows.Forms.GroupBox
    Friend WithEvents lblAddress As System.Windows.Forms.Label
    Friend WithEvents lblConfiguration As System.Windows.Forms.Label
    Friend WithEvents cdColorDialog As System.Windows.Forms.ColorDialog
    Friend WithEvents fdFontDialog As System.Windows.Forms.FontDialog
    Friend WithEvents ckbOpera As System.Windows.Forms.CheckBox
    Friend WithEvents ckbFirefox As System.Windows.Forms.CheckBox
    Friend WithEvents ckbMozilla As System.Windows.Forms.CheckBox
    Friend WithEvents ckbNetscape As System.Windows.Forms.CheckBox
    Friend WithEvents pbIEOn As System.Windows.Forms.PictureBox
    Friend WithEvents pbNSOn As System.Windows.Forms.PictureBox
    Friend WithEvents pbFFOn As System.Windows.Forms.PictureBox
    Friend WithEvents pbMZOn As System.Windows.Forms.PictureBox
    Friend WithEvents pbOPOn As System.Windows.Forms.PictureBox
    Friend WithEvents llSubscribe As System.Windows.Forms.LinkLabel
    Friend WithEvents btnClean As System.Windows.Forms.Button
    Friend WithEvents ckbAutoHideSearch As System.Windows.Forms.CheckBox
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents tabOptions As System.Windows.Forms.TabPage
    Friend WithEvents gbSearchPanel As System.Windows.Forms.GroupBox
    Friend WithEvents gbOptions As System.Windows.Forms.GroupBox
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents cboIllegalCharacters As System.Windows.Forms.ComboBox
    Friend WithEvents Label12 As System.Windows.Forms.Label
    Friend WithEvents Label13 As System.Windows.Forms.Label
    Friend WithEvents ckbIllegalChars As System.Windows.Forms.CheckBox
    Friend WithEvents cboDefaultMergeAction As System.Windows.Forms.ComboBox
    Friend WithEvents SaveFileDialog1 As System.Windows.Forms.SaveFileDialog
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents Label14 As System.Windows.Forms.Label
    Friend WithEvents ckbErrorReporting As System.Windows.Forms.CheckBox
    Friend WithEvents llCharacterOptions As System.Windows.Forms.LinkLabel
    Friend WithEvents llMergeOptions As System.Windows.Forms.LinkLabel
    Friend WithEvents Label15 As System.Windows.Forms.Label
    Friend WithEvents ckbUseSSL As System.Windows.Forms.CheckBox
    Friend WithEvents llMoreInfo_SSL As System.Windows.Forms.LinkLabel
    Friend WithEvents pbShield As System.Windows.Forms.PictureBox
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents pbViewIE As System.Windows.Forms.PictureBox
    Friend WithEvents pbViewOP As System.Windows.Forms.PictureBox
    Friend WithEvents pbViewNS As System.Windows.Forms.PictureBox
    Friend WithEvents pbViewMZ As System.Windows.Forms.PictureBox
    Friend WithEvents pbViewFF As System.Windows.Forms.PictureBox
    Friend WithEvents PictureBox4 As System.Windows.Forms.PictureBox

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmSettings))
        Me.tctlSettings = New System.Windows.Forms.TabControl
        Me.tabAccount = New System.Windows.Forms.TabPage
        Me.gbxAccountInformation = New System.Windows.Forms.GroupBox
        Me.btnClean = New System.Windows.Forms.Button
        Me.llSubscribe = New System.Windows.Forms.LinkLabel
        Me.Label3 = New System.Windows.Forms.Label
        Me.Label2 = New System.Windows.Forms.Label
        Me.lklChangeAccount = New System.Windows.Forms.LinkLabel
        Me.lklUpdateProfile = New System.Windows.Forms.LinkLabel
        Me.Label1 = New System.Windows.Forms.Label
        Me.Line1 = New System.Windows.Forms.Label
        Me.txtbIEBookmarksCount = New System.Windows.Forms.TextBox
        Me.txtbLicense = New System.Windows.Forms.TextBox
        Me.txtbSubscriptionExpires = New System.Windows.Forms.TextBox
        Me.txtbEmailAddress = New System.Windows.Forms.TextBox
        Me.lblBookmarks = New System.Windows.Forms.Label
        Me.lblLicense = New System.Windows.Forms.Label
        Me.lblSubscriptionExpires = New System.Windows.Forms.Label
        Me.lblEmail = New System.Windows.Forms.Label
        Me.tabBrowsers = New System.Windows.Forms.TabPage
        Me.GroupBox1 = New System.Windows.Forms.GroupBox
        Me.lblView = New System.Windows.Forms.Label
        Me.lblPath = New System.Windows.Forms.Label
        Me.llBrowserInfo = New System.Windows.Forms.LinkLabel
        Me.pbViewOPDir = New System.Windows.Forms.PictureBox
        Me.pbViewFFDir = New System.Windows.Forms.PictureBox
        Me.pbViewMZDir = New System.Windows.Forms.PictureBox
        Me.pbViewNSDir = New System.Windows.Forms.PictureBox
        Me.pbViewIEDir = New System.Windows.Forms.PictureBox
        Me.pbViewOP = New System.Windows.Forms.PictureBox
        Me.pbViewFF = New System.Windows.Forms.PictureBox
        Me.pbViewMZ = New System.Windows.Forms.PictureBox
        Me.pbViewNS = New System.Windows.Forms.PictureBox
        Me.pbViewIE = New System.Windows.Forms.PictureBox
        Me.Label6 = New System.Windows.Forms.Label
        Me.pbOPOn = New System.Windows.Forms.PictureBox
        Me.pbFFOn = New System.Windows.Forms.PictureBox
        Me.pbMZOn = New System.Windows.Forms.PictureBox
        Me.pbNSOn = New System.Windows.Forms.PictureBox
        Me.pbIEOn = New System.Windows.Forms.PictureBox
        Me.ckbOpera = New System.Windows.Forms.CheckBox
        Me.ckbFirefox = New System.Windows.Forms.CheckBox
        Me.ckbMozilla = New System.Windows.Forms.CheckBox
        Me.ckbNetscape = New System.Windows.Forms.CheckBox
        Me.ckbInternetExplorer = New System.Windows.Forms.CheckBox
        Me.Label4 = New System.Windows.Forms.Label
        Me.tabConnection = New System.Windows.Forms.TabPage
        Me.GroupBox2 = New System.Windows.Forms.GroupBox
        Me.txtbResponse = New System.Windows.Forms.Label
        Me.btnConfigProxy = New System.Windows.Forms.Button
        Me.pbShield = New System.Windows.Forms.PictureBox
        Me.llMoreInfo_SSL = New System.Windows.Forms.LinkLabel
        Me.ckbUseSSL = New System.Windows.Forms.CheckBox
        Me.Label15 = New System.Windows.Forms.Label
        Me.lblPort = New System.Windows.Forms.Label
        Me.lblAddress = New System.Windows.Forms.Label
        Me.btnTestConnection = New System.Windows.Forms.Button
        Me.txtbPort = New System.Windows.Forms.TextBox
        Me.txtbAddress = New System.Windows.Forms.TextBox
        Me.cboProxySettings = New System.Windows.Forms.ComboBox
        Me.lblConfiguration = New System.Windows.Forms.Label
        Me.Label5 = New System.Windows.Forms.Label
        Me.tabServer = New System.Windows.Forms.TabPage
        Me.gbServer = New System.Windows.Forms.GroupBox
        Me.GroupBox4 = New System.Windows.Forms.GroupBox
        Me.llServerSyncInfo = New System.Windows.Forms.LinkLabel
        Me.lblURI = New System.Windows.Forms.Label
        Me.txtbURI = New System.Windows.Forms.TextBox
        Me.cboServer = New System.Windows.Forms.ComboBox
        Me.Label20 = New System.Windows.Forms.Label
        Me.Label21 = New System.Windows.Forms.Label
        Me.gbSyncInterval = New System.Windows.Forms.GroupBox
        Me.Label17 = New System.Windows.Forms.Label
        Me.Label18 = New System.Windows.Forms.Label
        Me.nudSyncInterval = New System.Windows.Forms.NumericUpDown
        Me.tabOptions = New System.Windows.Forms.TabPage
        Me.gbOptions = New System.Windows.Forms.GroupBox
        Me.Label14 = New System.Windows.Forms.Label
        Me.llCharacterOptions = New System.Windows.Forms.LinkLabel
        Me.ckbErrorReporting = New System.Windows.Forms.CheckBox
        Me.Label10 = New System.Windows.Forms.Label
        Me.llMergeOptions = New System.Windows.Forms.LinkLabel
        Me.Label13 = New System.Windows.Forms.Label
        Me.ckbIllegalChars = New System.Windows.Forms.CheckBox
        Me.Label12 = New System.Windows.Forms.Label
        Me.Label11 = New System.Windows.Forms.Label
        Me.Label9 = New System.Windows.Forms.Label
        Me.cboDefaultMergeAction = New System.Windows.Forms.ComboBox
        Me.cboIllegalCharacters = New System.Windows.Forms.ComboBox
        Me.tabDisplay = New System.Windows.Forms.TabPage
        Me.GroupBox3 = New System.Windows.Forms.GroupBox
        Me.GroupBox5 = New System.Windows.Forms.GroupBox
        Me.lblPUProgress = New System.Windows.Forms.Label
        Me.Label19 = New System.Windows.Forms.Label
        Me.ckbShowColumns = New System.Windows.Forms.CheckBox
        Me.gbLanguage = New System.Windows.Forms.GroupBox
        Me.Label16 = New System.Windows.Forms.Label
        Me.cboLanguage = New System.Windows.Forms.ComboBox
        Me.gbSearchPanel = New System.Windows.Forms.GroupBox
        Me.Label7 = New System.Windows.Forms.Label
        Me.nudDelayTime = New System.Windows.Forms.NumericUpDown
        Me.ckbAutoHideSearch = New System.Windows.Forms.CheckBox
        Me.Label8 = New System.Windows.Forms.Label
        Me.btnClose = New System.Windows.Forms.Button
        Me.ImageList1 = New System.Windows.Forms.ImageList(Me.components)
        Me.cdColorDialog = New System.Windows.Forms.ColorDialog
        Me.fdFontDialog = New System.Windows.Forms.FontDialog
        Me.SaveFileDialog1 = New System.Windows.Forms.SaveFileDialog
        Me.PictureBox4 = New System.Windows.Forms.PictureBox
        Me.tctlSettings.SuspendLayout()
        Me.tabAccount.SuspendLayout()
        Me.gbxAccountInformation.SuspendLayout()
        Me.tabBrowsers.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        CType(Me.pbViewOPDir, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.pbViewFFDir, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.pbViewMZDir, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.pbViewNSDir, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.pbViewIEDir, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.pbViewOP, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.pbViewFF, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.pbViewMZ, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.pbViewNS, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.pbViewIE, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.pbOPOn, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.pbFFOn, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.pbMZOn, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.pbNSOn, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.pbIEOn, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tabConnection.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        CType(Me.pbShield, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tabServer.SuspendLayout()
        Me.gbServer.SuspendLayout()
        Me.GroupBox4.SuspendLayout()
        Me.gbSyncInterval.SuspendLayout()
        CType(Me.nudSyncInterval, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tabOptions.SuspendLayout()
        Me.gbOptions.SuspendLayout()
        Me.tabDisplay.SuspendLayout()
        Me.GroupBox3.SuspendLayout()
        Me.GroupBox5.SuspendLayout()
        Me.gbLanguage.SuspendLayout()
        Me.gbSearchPanel.SuspendLayout()
        CType(Me.nudDelayTime, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PictureBox4, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'tctlSettings
        '
        Me.tctlSettings.Controls.Add(Me.tabAccount)
        Me.tctlSettings.Controls.Add(Me.tabBrowsers)
        Me.tctlSettings.Controls.Add(Me.tabConnection)
        Me.tctlSettings.Controls.Add(Me.tabServer)
        Me.tctlSettings.Controls.Add(Me.tabOptions)
        Me.tctlSettings.Controls.Add(Me.tabDisplay)
        Me.tctlSettings.HotTrack = True
        resources.ApplyResources(Me.tctlSettings, "tctlSettings")
        Me.tctlSettings.Name = "tctlSettings"
        Me.tctlSettings.SelectedIndex = 0
        '
        'tabAccount
        '
        Me.tabAccount.BackColor = System.Drawing.SystemColors.ControlLightLight
        Me.tabAccount.Controls.Add(Me.gbxAccountInformation)
        resources.ApplyResources(Me.tabAccount, "tabAccount")
        Me.tabAccount.Name = "tabAccount"
        Me.tabAccount.UseVisualStyleBackColor = True
        '
        'gbxAccountInformation
        '
        Me.gbxAccountInformation.BackColor = System.Drawing.SystemColors.ControlLightLight
        Me.gbxAccountInformation.Controls.Add(Me.btnClean)
        Me.gbxAccountInformation.Controls.Add(Me.llSubscribe)
        Me.gbxAccountInformation.Controls.Add(Me.Label3)
        Me.gbxAccountInformation.Controls.Add(Me.Label2)
        Me.gbxAccountInformation.Controls.Add(Me.lklChangeAccount)
        Me.gbxAccountInformation.Controls.Add(Me.lklUpdateProfile)
        Me.gbxAccountInformation.Controls.Add(Me.Label1)
        Me.gbxAccountInformation.Controls.Add(Me.Line1)
        Me.gbxAccountInformation.Controls.Add(Me.txtbIEBookmarksCount)
        Me.gbxAccountInformation.Controls.Add(Me.txtbLicense)
        Me.gbxAccountInformation.Controls.Add(Me.txtbSubscriptionExpires)
        Me.gbxAccountInformation.Controls.Add(Me.txtbEmailAddress)
        Me.gbxAccountInformation.Controls.Add(Me.lblBookmarks)
        Me.gbxAccountInformation.Controls.Add(Me.lblLicense)
        Me.gbxAccountInformation.Controls.Add(Me.lblSubscriptionExpires)
        Me.gbxAccountInformation.Controls.Add(Me.lblEmail)
        resources.ApplyResources(Me.gbxAccountInformation, "gbxAccountInformation")
        Me.gbxAccountInformation.Name = "gbxAccountInformation"
        Me.gbxAccountInformation.TabStop = False
        '
        'btnClean
        '
        resources.ApplyResources(Me.btnClean, "btnClean")
        Me.btnClean.Name = "btnClean"
        '
        'llSubscribe
        '
        Me.llSubscribe.BackColor = System.Drawing.Color.Transparent
        resources.ApplyResources(Me.llSubscribe, "llSubscribe")
        Me.llSubscribe.Name = "llSubscribe"
        Me.llSubscribe.TabStop = True
        Me.llSubscribe.Tag = "common/sales.php"
        Me.llSubscribe.UseCompatibleTextRendering = True
        '
        'Label3
        '
        Me.Label3.BackColor = System.Drawing.Color.Transparent
        resources.ApplyResources(Me.Label3, "Label3")
        Me.Label3.Name = "Label3"
        '
        'Label2
        '
        Me.Label2.BackColor = System.Drawing.SystemColors.ControlDarkDark
        Me.Label2.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        resources.ApplyResources(Me.Label2, "Label2")
        Me.Label2.Name = "Label2"
        '
        'lklChangeAccount
        '
        Me.lklChangeAccount.BackColor = System.Drawing.Color.Transparent
        resources.ApplyResources(Me.lklChangeAccount, "lklChangeAccount")
        Me.lklChangeAccount.Name = "lklChangeAccount"
        Me.lklChangeAccount.TabStop = True
        Me.lklChangeAccount.UseCompatibleTextRendering = True
        '
        'lklUpdateProfile
        '
        Me.lklUpdateProfile.BackColor = System.Drawing.Color.Transparent
        resources.ApplyResources(Me.lklUpdateProfile, "lklUpdateProfile")
        Me.lklUpdateProfile.Name = "lklUpdateProfile"
        Me.lklUpdateProfile.TabStop = True
        Me.lklUpdateProfile.Tag = "common/profile.php"
        Me.lklUpdateProfile.UseCompatibleTextRendering = True
        '
        'Label1
        '
        Me.Label1.BackColor = System.Drawing.Color.Transparent
        resources.ApplyResources(Me.Label1, "Label1")
        Me.Label1.Name = "Label1"
        '
        'Line1
        '
        Me.Line1.BackColor = System.Drawing.SystemColors.ControlDarkDark
        Me.Line1.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        resources.ApplyResources(Me.Line1, "Line1")
        Me.Line1.Name = "Line1"
        '
        'txtbIEBookmarksCount
        '
        Me.txtbIEBookmarksCount.BackColor = System.Drawing.SystemColors.ControlLightLight
        Me.txtbIEBookmarksCount.BorderStyle = System.Windows.Forms.BorderStyle.None
        resources.ApplyResources(Me.txtbIEBookmarksCount, "txtbIEBookmarksCount")
        Me.txtbIEBookmarksCount.Name = "txtbIEBookmarksCount"
        '
        'txtbLicense
        '
        Me.txtbLicense.BackColor = System.Drawing.SystemColors.ControlLightLight
        Me.txtbLicense.BorderStyle = System.Windows.Forms.BorderStyle.None
        resources.ApplyResources(Me.txtbLicense, "txtbLicense")
        Me.txtbLicense.Name = "txtbLicense"
        '
        'txtbSubscriptionExpires
        '
        Me.txtbSubscriptionExpires.BackColor = System.Drawing.SystemColors.ControlLightLight
        Me.txtbSubscriptionExpires.BorderStyle = System.Windows.Forms.BorderStyle.None
        resources.ApplyResources(Me.txtbSubscriptionExpires, "txtbSubscriptionExpires")
        Me.txtbSubscriptionExpires.Name = "txtbSubscriptionExpires"
        '
        'txtbEmailAddress
        '
        Me.txtbEmailAddress.BackColor = System.Drawing.SystemColors.ControlLightLight
        Me.txtbEmailAddress.BorderStyle = System.Windows.Forms.BorderStyle.None
        resources.ApplyResources(Me.txtbEmailAddress, "txtbEmailAddress")
        Me.txtbEmailAddress.Name = "txtbEmailAddress"
        '
        'lblBookmarks
        '
        Me.lblBookmarks.BackColor = System.Drawing.Color.Transparent
        resources.ApplyResources(Me.lblBookmarks, "lblBookmarks")
        Me.lblBookmarks.Name = "lblBookmarks"
        '
        'lblLicense
        '
        Me.lblLicense.BackColor = System.Drawing.Color.Transparent
        resources.ApplyResources(Me.lblLicense, "lblLicense")
        Me.lblLicense.Name = "lblLicense"
        '
        'lblSubscriptionExpires
        '
        Me.lblSubscriptionExpires.BackColor = System.Drawing.Color.Transparent
        resources.ApplyResources(Me.lblSubscriptionExpires, "lblSubscriptionExpires")
        Me.lblSubscriptionExpires.Name = "lblSubscriptionExpires"
        '
        'lblEmail
        '
        Me.lblEmail.BackColor = System.Drawing.Color.Transparent
        resources.ApplyResources(Me.lblEmail, "lblEmail")
        Me.lblEmail.Name = "lblEmail"
        '
        'tabBrowsers
        '
        Me.tabBrowsers.BackColor = System.Drawing.SystemColors.ControlLightLight
        Me.tabBrowsers.Controls.Add(Me.GroupBox1)
        resources.ApplyResources(Me.tabBrowsers, "tabBrowsers")
        Me.tabBrowsers.Name = "tabBrowsers"
        Me.tabBrowsers.UseVisualStyleBackColor = True
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.lblView)
        Me.GroupBox1.Controls.Add(Me.lblPath)
        Me.GroupBox1.Controls.Add(Me.llBrowserInfo)
        Me.GroupBox1.Controls.Add(Me.pbViewOPDir)
        Me.GroupBox1.Controls.Add(Me.pbViewFFDir)
        Me.GroupBox1.Controls.Add(Me.pbViewMZDir)
        Me.GroupBox1.Controls.Add(Me.pbViewNSDir)
        Me.GroupBox1.Controls.Add(Me.pbViewIEDir)
        Me.GroupBox1.Controls.Add(Me.pbViewOP)
        Me.GroupBox1.Controls.Add(Me.pbViewFF)
        Me.GroupBox1.Controls.Add(Me.pbViewMZ)
        Me.GroupBox1.Controls.Add(Me.pbViewNS)
        Me.GroupBox1.Controls.Add(Me.pbViewIE)
        Me.GroupBox1.Controls.Add(Me.Label6)
        Me.GroupBox1.Controls.Add(Me.pbOPOn)
        Me.GroupBox1.Controls.Add(Me.pbFFOn)
        Me.GroupBox1.Controls.Add(Me.pbMZOn)
        Me.GroupBox1.Controls.Add(Me.pbNSOn)
        Me.GroupBox1.Controls.Add(Me.pbIEOn)
        Me.GroupBox1.Controls.Add(Me.ckbOpera)
        Me.GroupBox1.Controls.Add(Me.ckbFirefox)
        Me.GroupBox1.Controls.Add(Me.ckbMozilla)
        Me.GroupBox1.Controls.Add(Me.ckbNetscape)
        Me.GroupBox1.Controls.Add(Me.ckbInternetExplorer)
        Me.GroupBox1.Controls.Add(Me.Label4)
        resources.ApplyResources(Me.GroupBox1, "GroupBox1")
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.TabStop = False
        '
        'lblView
        '
        resources.ApplyResources(Me.lblView, "lblView")
        Me.lblView.Name = "lblView"
        '
        'lblPath
        '
        resources.ApplyResources(Me.lblPath, "lblPath")
        Me.lblPath.Name = "lblPath"
        '
        'llBrowserInfo
        '
        resources.ApplyResources(Me.llBrowserInfo, "llBrowserInfo")
        Me.llBrowserInfo.Name = "llBrowserInfo"
        Me.llBrowserInfo.TabStop = True
        Me.llBrowserInfo.Tag = "help/clientinfo.html#browserdetection"
        Me.llBrowserInfo.UseCompatibleTextRendering = True
        '
        'pbViewOPDir
        '
        Me.pbViewOPDir.Cursor = System.Windows.Forms.Cursors.Hand
        resources.ApplyResources(Me.pbViewOPDir, "pbViewOPDir")
        Me.pbViewOPDir.Name = "pbViewOPDir"
        Me.pbViewOPDir.TabStop = False
        '
        'pbViewFFDir
        '
        Me.pbViewFFDir.Cursor = System.Windows.Forms.Cursors.Hand
        resources.ApplyResources(Me.pbViewFFDir, "pbViewFFDir")
        Me.pbViewFFDir.Name = "pbViewFFDir"
        Me.pbViewFFDir.TabStop = False
        '
        'pbViewMZDir
        '
        Me.pbViewMZDir.Cursor = System.Windows.Forms.Cursors.Hand
        resources.ApplyResources(Me.pbViewMZDir, "pbViewMZDir")
        Me.pbViewMZDir.Name = "pbViewMZDir"
        Me.pbViewMZDir.TabStop = False
        '
        'pbViewNSDir
        '
        Me.pbViewNSDir.Cursor = System.Windows.Forms.Cursors.Hand
        resources.ApplyResources(Me.pbViewNSDir, "pbViewNSDir")
        Me.pbViewNSDir.Name = "pbViewNSDir"
        Me.pbViewNSDir.TabStop = False
        '
        'pbViewIEDir
        '
        Me.pbViewIEDir.Cursor = System.Windows.Forms.Cursors.Hand
        resources.ApplyResources(Me.pbViewIEDir, "pbViewIEDir")
        Me.pbViewIEDir.Name = "pbViewIEDir"
        Me.pbViewIEDir.TabStop = False
        '
        'pbViewOP
        '
        Me.pbViewOP.BackColor = System.Drawing.SystemColors.ControlLightLight
        Me.pbViewOP.Cursor = System.Windows.Forms.Cursors.Hand
        resources.ApplyResources(Me.pbViewOP, "pbViewOP")
        Me.pbViewOP.Name = "pbViewOP"
        Me.pbViewOP.TabStop = False
        '
        'pbViewFF
        '
        Me.pbViewFF.BackColor = System.Drawing.SystemColors.ControlLightLight
        Me.pbViewFF.Cursor = System.Windows.Forms.Cursors.Hand
        resources.ApplyResources(Me.pbViewFF, "pbViewFF")
        Me.pbViewFF.Name = "pbViewFF"
        Me.pbViewFF.TabStop = False
        '
        'pbViewMZ
        '
        Me.pbViewMZ.BackColor = System.Drawing.SystemColors.ControlLightLight
        Me.pbViewMZ.Cursor = System.Windows.Forms.Cursors.Hand
        resources.ApplyResources(Me.pbViewMZ, "pbViewMZ")
        Me.pbViewMZ.Name = "pbViewMZ"
        Me.pbViewMZ.TabStop = False
        '
        'pbViewNS
        '
        Me.pbViewNS.BackColor = System.Drawing.SystemColors.ControlLightLight
        Me.pbViewNS.Cursor = System.Windows.Forms.Cursors.Hand
        resources.ApplyResources(Me.pbViewNS, "pbViewNS")
        Me.pbViewNS.Name = "pbViewNS"
        Me.pbViewNS.TabStop = False
        '
        'pbViewIE
        '
        Me.pbViewIE.Cursor = System.Windows.Forms.Cursors.Hand
        resources.ApplyResources(Me.pbViewIE, "pbViewIE")
        Me.pbViewIE.Name = "pbViewIE"
        Me.pbViewIE.TabStop = False
        '
        'Label6
        '
        resources.ApplyResources(Me.Label6, "Label6")
        Me.Label6.Name = "Label6"
        '
        'pbOPOn
        '
        resources.ApplyResources(Me.pbOPOn, "pbOPOn")
        Me.pbOPOn.Name = "pbOPOn"
        Me.pbOPOn.TabStop = False
        '
        'pbFFOn
        '
        resources.ApplyResources(Me.pbFFOn, "pbFFOn")
        Me.pbFFOn.Name = "pbFFOn"
        Me.pbFFOn.TabStop = False
        '
        'pbMZOn
        '
        resources.ApplyResources(Me.pbMZOn, "pbMZOn")
        Me.pbMZOn.Name = "pbMZOn"
        Me.pbMZOn.TabStop = False
        '
        'pbNSOn
        '
        resources.ApplyResources(Me.pbNSOn, "pbNSOn")
        Me.pbNSOn.Name = "pbNSOn"
        Me.pbNSOn.TabStop = False
        '
        'pbIEOn
        '
        resources.ApplyResources(Me.pbIEOn, "pbIEOn")
        Me.pbIEOn.Name = "pbIEOn"
        Me.pbIEOn.TabStop = False
        '
        'ckbOpera
        '
        resources.ApplyResources(Me.ckbOpera, "ckbOpera")
        Me.ckbOpera.Name = "ckbOpera"
        '
        'ckbFirefox
        '
        resources.ApplyResources(Me.ckbFirefox, "ckbFirefox")
        Me.ckbFirefox.Name = "ckbFirefox"
        '
        'ckbMozilla
        '
        resources.ApplyResources(Me.ckbMozilla, "ckbMozilla")
        Me.ckbMozilla.Name = "ckbMozilla"
        '
        'ckbNetscape
        '
        resources.ApplyResources(Me.ckbNetscape, "ckbNetscape")
        Me.ckbNetscape.Name = "ckbNetscape"
        '
        'ckbInternetExplorer
        '
        Me.ckbInternetExplorer.Checked = True
        Me.ckbInternetExplorer.CheckState = System.Windows.Forms.CheckState.Checked
        resources.ApplyResources(Me.ckbInternetExplorer, "ckbInternetExplorer")
        Me.ckbInternetExplorer.Name = "ckbInternetExplorer"
        '
        'Label4
        '
        resources.ApplyResources(Me.Label4, "Label4")
        Me.Label4.Name = "Label4"
        '
        'tabConnection
        '
        Me.tabConnection.BackColor = System.Drawing.SystemColors.ControlLightLight
        Me.tabConnection.Controls.Add(Me.GroupBox2)
        resources.ApplyResources(Me.tabConnection, "tabConnection")
        Me.tabConnection.Name = "tabConnection"
        Me.tabConnection.UseVisualStyleBackColor = True
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.txtbResponse)
        Me.GroupBox2.Controls.Add(Me.btnConfigProxy)
        Me.GroupBox2.Controls.Add(Me.pbShield)
        Me.GroupBox2.Controls.Add(Me.llMoreInfo_SSL)
        Me.GroupBox2.Controls.Add(Me.ckbUseSSL)
        Me.GroupBox2.Controls.Add(Me.Label15)
        Me.GroupBox2.Controls.Add(Me.lblPort)
        Me.GroupBox2.Controls.Add(Me.lblAddress)
        Me.GroupBox2.Controls.Add(Me.btnTestConnection)
        Me.GroupBox2.Controls.Add(Me.txtbPort)
        Me.GroupBox2.Controls.Add(Me.txtbAddress)
        Me.GroupBox2.Controls.Add(Me.cboProxySettings)
        Me.GroupBox2.Controls.Add(Me.lblConfiguration)
        Me.GroupBox2.Controls.Add(Me.Label5)
        resources.ApplyResources(Me.GroupBox2, "GroupBox2")
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.TabStop = False
        '
        'txtbResponse
        '
        resources.ApplyResources(Me.txtbResponse, "txtbResponse")
        Me.txtbResponse.Name = "txtbResponse"
        '
        'btnConfigProxy
        '
        resources.ApplyResources(Me.btnConfigProxy, "btnConfigProxy")
        Me.btnConfigProxy.Name = "btnConfigProxy"
        Me.btnConfigProxy.UseVisualStyleBackColor = True
        '
        'pbShield
        '
        resources.ApplyResources(Me.pbShield, "pbShield")
        Me.pbShield.Name = "pbShield"
        Me.pbShield.TabStop = False
        '
        'llMoreInfo_SSL
        '
        resources.ApplyResources(Me.llMoreInfo_SSL, "llMoreInfo_SSL")
        Me.llMoreInfo_SSL.Name = "llMoreInfo_SSL"
        Me.llMoreInfo_SSL.TabStop = True
        Me.llMoreInfo_SSL.Tag = "help/clientinfo.html#sslinfo"
        Me.llMoreInfo_SSL.UseCompatibleTextRendering = True
        '
        'ckbUseSSL
        '
        resources.ApplyResources(Me.ckbUseSSL, "ckbUseSSL")
        Me.ckbUseSSL.Name = "ckbUseSSL"
        '
        'Label15
        '
        Me.Label15.BackColor = System.Drawing.SystemColors.ControlDarkDark
        Me.Label15.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        resources.ApplyResources(Me.Label15, "Label15")
        Me.Label15.Name = "Label15"
        '
        'lblPort
        '
        resources.ApplyResources(Me.lblPort, "lblPort")
        Me.lblPort.Name = "lblPort"
        '
        'lblAddress
        '
        resources.ApplyResources(Me.lblAddress, "lblAddress")
        Me.lblAddress.Name = "lblAddress"
        '
        'btnTestConnection
        '
        resources.ApplyResources(Me.btnTestConnection, "btnTestConnection")
        Me.btnTestConnection.Name = "btnTestConnection"
        '
        'txtbPort
        '
        resources.ApplyResources(Me.txtbPort, "txtbPort")
        Me.txtbPort.Name = "txtbPort"
        '
        'txtbAddress
        '
        resources.ApplyResources(Me.txtbAddress, "txtbAddress")
        Me.txtbAddress.Name = "txtbAddress"
        '
        'cboProxySettings
        '
        resources.ApplyResources(Me.cboProxySettings, "cboProxySettings")
        Me.cboProxySettings.Items.AddRange(New Object() {resources.GetString("cboProxySettings.Items"), resources.GetString("cboProxySettings.Items1"), resources.GetString("cboProxySettings.Items2"), resources.GetString("cboProxySettings.Items3"), resources.GetString("cboProxySettings.Items4"), resources.GetString("cboProxySettings.Items5"), resources.GetString("cboProxySettings.Items6")})
        Me.cboProxySettings.Name = "cboProxySettings"
        '
        'lblConfiguration
        '
        resources.ApplyResources(Me.lblConfiguration, "lblConfiguration")
        Me.lblConfiguration.Name = "lblConfiguration"
        '
        'Label5
        '
        resources.ApplyResources(Me.Label5, "Label5")
        Me.Label5.Name = "Label5"
        '
        'tabServer
        '
        Me.tabServer.Controls.Add(Me.gbServer)
        resources.ApplyResources(Me.tabServer, "tabServer")
        Me.tabServer.Name = "tabServer"
        Me.tabServer.UseVisualStyleBackColor = True
        '
        'gbServer
        '
        Me.gbServer.BackColor = System.Drawing.SystemColors.ControlLightLight
        Me.gbServer.Controls.Add(Me.GroupBox4)
        Me.gbServer.Controls.Add(Me.gbSyncInterval)
        resources.ApplyResources(Me.gbServer, "gbServer")
        Me.gbServer.Name = "gbServer"
        Me.gbServer.TabStop = False
        '
        'GroupBox4
        '
        Me.GroupBox4.BackColor = System.Drawing.SystemColors.ControlLightLight
        Me.GroupBox4.Controls.Add(Me.llServerSyncInfo)
        Me.GroupBox4.Controls.Add(Me.lblURI)
        Me.GroupBox4.Controls.Add(Me.txtbURI)
        Me.GroupBox4.Controls.Add(Me.cboServer)
        Me.GroupBox4.Controls.Add(Me.Label20)
        Me.GroupBox4.Controls.Add(Me.Label21)
        resources.ApplyResources(Me.GroupBox4, "GroupBox4")
        Me.GroupBox4.Name = "GroupBox4"
        Me.GroupBox4.TabStop = False
        '
        'llServerSyncInfo
        '
        resources.ApplyResources(Me.llServerSyncInfo, "llServerSyncInfo")
        Me.llServerSyncInfo.Name = "llServerSyncInfo"
        Me.llServerSyncInfo.TabStop = True
        Me.llServerSyncInfo.Tag = "help/clientinfo.html#syncserveroptions"
        Me.llServerSyncInfo.UseCompatibleTextRendering = True
        '
        'lblURI
        '
        resources.ApplyResources(Me.lblURI, "lblURI")
        Me.lblURI.Name = "lblURI"
        '
        'txtbURI
        '
        resources.ApplyResources(Me.txtbURI, "txtbURI")
        Me.txtbURI.Name = "txtbURI"
        '
        'cboServer
        '
        resources.ApplyResources(Me.cboServer, "cboServer")
        Me.cboServer.Items.AddRange(New Object() {resources.GetString("cboServer.Items"), resources.GetString("cboServer.Items1"), resources.GetString("cboServer.Items2")})
        Me.cboServer.Name = "cboServer"
        '
        'Label20
        '
        resources.ApplyResources(Me.Label20, "Label20")
        Me.Label20.Name = "Label20"
        '
        'Label21
        '
        resources.ApplyResources(Me.Label21, "Label21")
        Me.Label21.Name = "Label21"
        '
        'gbSyncInterval
        '
        Me.gbSyncInterval.BackColor = System.Drawing.SystemColors.ControlLightLight
        Me.gbSyncInterval.Controls.Add(Me.Label17)
        Me.gbSyncInterval.Controls.Add(Me.Label18)
        Me.gbSyncInterval.Controls.Add(Me.nudSyncInterval)
        resources.ApplyResources(Me.gbSyncInterval, "gbSyncInterval")
        Me.gbSyncInterval.Name = "gbSyncInterval"
        Me.gbSyncInterval.TabStop = False
        '
        'Label17
        '
        resources.ApplyResources(Me.Label17, "Label17")
        Me.Label17.Name = "Label17"
        '
        'Label18
        '
        resources.ApplyResources(Me.Label18, "Label18")
        Me.Label18.Name = "Label18"
        '
        'nudSyncInterval
        '
        Me.nudSyncInterval.Increment = New Decimal(New Integer() {5, 0, 0, 0})
        resources.ApplyResources(Me.nudSyncInterval, "nudSyncInterval")
        Me.nudSyncInterval.Maximum = New Decimal(New Integer() {1440, 0, 0, 0})
        Me.nudSyncInterval.Minimum = New Decimal(New Integer() {20, 0, 0, 0})
        Me.nudSyncInterval.Name = "nudSyncInterval"
        Me.nudSyncInterval.Value = New Decimal(New Integer() {60, 0, 0, 0})
        '
        'tabOptions
        '
        Me.tabOptions.BackColor = System.Drawing.SystemColors.ControlLightLight
        Me.tabOptions.Controls.Add(Me.gbOptions)
        resources.ApplyResources(Me.tabOptions, "tabOptions")
        Me.tabOptions.Name = "tabOptions"
        Me.tabOptions.UseVisualStyleBackColor = True
        '
        'gbOptions
        '
        Me.gbOptions.Controls.Add(Me.Label14)
        Me.gbOptions.Controls.Add(Me.llCharacterOptions)
        Me.gbOptions.Controls.Add(Me.ckbErrorReporting)
        Me.gbOptions.Controls.Add(Me.Label10)
        Me.gbOptions.Controls.Add(Me.llMergeOptions)
        Me.gbOptions.Controls.Add(Me.Label13)
        Me.gbOptions.Controls.Add(Me.ckbIllegalChars)
        Me.gbOptions.Controls.Add(Me.Label12)
        Me.gbOptions.Controls.Add(Me.Label11)
        Me.gbOptions.Controls.Add(Me.Label9)
        Me.gbOptions.Controls.Add(Me.cboDefaultMergeAction)
        Me.gbOptions.Controls.Add(Me.cboIllegalCharacters)
        resources.ApplyResources(Me.gbOptions, "gbOptions")
        Me.gbOptions.Name = "gbOptions"
        Me.gbOptions.TabStop = False
        '
        'Label14
        '
        resources.ApplyResources(Me.Label14, "Label14")
        Me.Label14.Name = "Label14"
        '
        'llCharacterOptions
        '
        resources.ApplyResources(Me.llCharacterOptions, "llCharacterOptions")
        Me.llCharacterOptions.Name = "llCharacterOptions"
        Me.llCharacterOptions.TabStop = True
        Me.llCharacterOptions.Tag = "help/clientinfo.html#charoptions"
        Me.llCharacterOptions.UseCompatibleTextRendering = True
        '
        'ckbErrorReporting
        '
        Me.ckbErrorReporting.Checked = True
        Me.ckbErrorReporting.CheckState = System.Windows.Forms.CheckState.Checked
        resources.ApplyResources(Me.ckbErrorReporting, "ckbErrorReporting")
        Me.ckbErrorReporting.Name = "ckbErrorReporting"
        '
        'Label10
        '
        Me.Label10.BackColor = System.Drawing.SystemColors.ControlDarkDark
        Me.Label10.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        resources.ApplyResources(Me.Label10, "Label10")
        Me.Label10.Name = "Label10"
        '
        'llMergeOptions
        '
        resources.ApplyResources(Me.llMergeOptions, "llMergeOptions")
        Me.llMergeOptions.Name = "llMergeOptions"
        Me.llMergeOptions.TabStop = True
        Me.llMergeOptions.Tag = "help/clientinfo.html#mergeoptions"
        Me.llMergeOptions.UseCompatibleTextRendering = True
        '
        'Label13
        '
        Me.Label13.BackColor = System.Drawing.SystemColors.ControlDarkDark
        Me.Label13.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        resources.ApplyResources(Me.Label13, "Label13")
        Me.Label13.Name = "Label13"
        '
        'ckbIllegalChars
        '
        resources.ApplyResources(Me.ckbIllegalChars, "ckbIllegalChars")
        Me.ckbIllegalChars.Name = "ckbIllegalChars"
        Me.ckbIllegalChars.Tag = "test"
        '
        'Label12
        '
        resources.ApplyResources(Me.Label12, "Label12")
        Me.Label12.Name = "Label12"
        '
        'Label11
        '
        resources.ApplyResources(Me.Label11, "Label11")
        Me.Label11.Name = "Label11"
        '
        'Label9
        '
        resources.ApplyResources(Me.Label9, "Label9")
        Me.Label9.Name = "Label9"
        '
        'cboDefaultMergeAction
        '
        Me.cboDefaultMergeAction.DropDownWidth = 210
        resources.ApplyResources(Me.cboDefaultMergeAction, "cboDefaultMergeAction")
        Me.cboDefaultMergeAction.Items.AddRange(New Object() {resources.GetString("cboDefaultMergeAction.Items"), resources.GetString("cboDefaultMergeAction.Items1"), resources.GetString("cboDefaultMergeAction.Items2"), resources.GetString("cboDefaultMergeAction.Items3")})
        Me.cboDefaultMergeAction.Name = "cboDefaultMergeAction"
        '
        'cboIllegalCharacters
        '
        resources.ApplyResources(Me.cboIllegalCharacters, "cboIllegalCharacters")
        Me.cboIllegalCharacters.Items.AddRange(New Object() {resources.GetString("cboIllegalCharacters.Items"), resources.GetString("cboIllegalCharacters.Items1")})
        Me.cboIllegalCharacters.Name = "cboIllegalCharacters"
        '
        'tabDisplay
        '
        Me.tabDisplay.BackColor = System.Drawing.SystemColors.ControlLightLight
        Me.tabDisplay.Controls.Add(Me.GroupBox3)
        resources.ApplyResources(Me.tabDisplay, "tabDisplay")
        Me.tabDisplay.Name = "tabDisplay"
        Me.tabDisplay.UseVisualStyleBackColor = True
        '
        'GroupBox3
        '
        Me.GroupBox3.Controls.Add(Me.GroupBox5)
        Me.GroupBox3.Controls.Add(Me.gbLanguage)
        Me.GroupBox3.Controls.Add(Me.gbSearchPanel)
        resources.ApplyResources(Me.GroupBox3, "GroupBox3")
        Me.GroupBox3.Name = "GroupBox3"
        Me.GroupBox3.TabStop = False
        '
        'GroupBox5
        '
        Me.GroupBox5.Controls.Add(Me.lblPUProgress)
        Me.GroupBox5.Controls.Add(Me.Label19)
        Me.GroupBox5.Controls.Add(Me.ckbShowColumns)
        resources.ApplyResources(Me.GroupBox5, "GroupBox5")
        Me.GroupBox5.Name = "GroupBox5"
        Me.GroupBox5.TabStop = False
        '
        'lblPUProgress
        '
        resources.ApplyResources(Me.lblPUProgress, "lblPUProgress")
        Me.lblPUProgress.Name = "lblPUProgress"
        '
        'Label19
        '
        resources.ApplyResources(Me.Label19, "Label19")
        Me.Label19.Name = "Label19"
        '
        'ckbShowColumns
        '
        resources.ApplyResources(Me.ckbShowColumns, "ckbShowColumns")
        Me.ckbShowColumns.Name = "ckbShowColumns"
        Me.ckbShowColumns.UseVisualStyleBackColor = True
        '
        'gbLanguage
        '
        Me.gbLanguage.Controls.Add(Me.Label16)
        Me.gbLanguage.Controls.Add(Me.cboLanguage)
        resources.ApplyResources(Me.gbLanguage, "gbLanguage")
        Me.gbLanguage.Name = "gbLanguage"
        Me.gbLanguage.TabStop = False
        '
        'Label16
        '
        resources.ApplyResources(Me.Label16, "Label16")
        Me.Label16.Name = "Label16"
        '
        'cboLanguage
        '
        Me.cboLanguage.FormattingEnabled = True
        Me.cboLanguage.Items.AddRange(New Object() {resources.GetString("cboLanguage.Items"), resources.GetString("cboLanguage.Items1"), resources.GetString("cboLanguage.Items2"), resources.GetString("cboLanguage.Items3"), resources.GetString("cboLanguage.Items4"), resources.GetString("cboLanguage.Items5"), resources.GetString("cboLanguage.Items6")})
        resources.ApplyResources(Me.cboLanguage, "cboLanguage")
        Me.cboLanguage.Name = "cboLanguage"
        '
        'gbSearchPanel
        '
        Me.gbSearchPanel.Controls.Add(Me.Label7)
        Me.gbSearchPanel.Controls.Add(Me.nudDelayTime)
        Me.gbSearchPanel.Controls.Add(Me.ckbAutoHideSearch)
        Me.gbSearchPanel.Controls.Add(Me.Label8)
        resources.ApplyResources(Me.gbSearchPanel, "gbSearchPanel")
        Me.gbSearchPanel.Name = "gbSearchPanel"
        Me.gbSearchPanel.TabStop = False
        '
        'Label7
        '
        resources.ApplyResources(Me.Label7, "Label7")
        Me.Label7.Name = "Label7"
        '
        'nudDelayTime
        '
        Me.nudDelayTime.Increment = New Decimal(New Integer() {5, 0, 0, 0})
        resources.ApplyResources(Me.nudDelayTime, "nudDelayTime")
        Me.nudDelayTime.Maximum = New Decimal(New Integer() {360, 0, 0, 0})
        Me.nudDelayTime.Minimum = New Decimal(New Integer() {20, 0, 0, 0})
        Me.nudDelayTime.Name = "nudDelayTime"
        Me.nudDelayTime.Value = New Decimal(New Integer() {60, 0, 0, 0})
        '
        'ckbAutoHideSearch
        '
        Me.ckbAutoHideSearch.Checked = True
        Me.ckbAutoHideSearch.CheckState = System.Windows.Forms.CheckState.Checked
        resources.ApplyResources(Me.ckbAutoHideSearch, "ckbAutoHideSearch")
        Me.ckbAutoHideSearch.Name = "ckbAutoHideSearch"
        '
        'Label8
        '
        resources.ApplyResources(Me.Label8, "Label8")
        Me.Label8.Name = "Label8"
        '
        'btnClose
        '
        Me.btnClose.BackColor = System.Drawing.SystemColors.ControlLightLight
        resources.ApplyResources(Me.btnClose, "btnClose")
        Me.btnClose.Name = "btnClose"
        Me.btnClose.UseVisualStyleBackColor = False
        '
        'ImageList1
        '
        Me.ImageList1.ColorDepth = System.Windows.Forms.ColorDepth.Depth8Bit
        resources.ApplyResources(Me.ImageList1, "ImageList1")
        Me.ImageList1.TransparentColor = System.Drawing.Color.Transparent
        '
        'cdColorDialog
        '
        Me.cdColorDialog.AllowFullOpen = False
        Me.cdColorDialog.ShowHelp = True
        '
        'PictureBox4
        '
        Me.PictureBox4.BackColor = System.Drawing.SystemColors.ControlLightLight
        resources.ApplyResources(Me.PictureBox4, "PictureBox4")
        Me.PictureBox4.Name = "PictureBox4"
        Me.PictureBox4.TabStop = False
        '
        'frmSettings
        '
        resources.ApplyResources(Me, "$this")
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.Controls.Add(Me.btnClose)
        Me.Controls.Add(Me.tctlSettings)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmSettings"
        Me.ShowInTaskbar = False
        Me.TopMost = True
        Me.tctlSettings.ResumeLayout(False)
        Me.tabAccount.ResumeLayout(False)
        Me.gbxAccountInformation.ResumeLayout(False)
        Me.gbxAccountInformation.PerformLayout()
        Me.tabBrowsers.ResumeLayout(False)
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        CType(Me.pbViewOPDir, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.pbViewFFDir, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.pbViewMZDir, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.pbViewNSDir, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.pbViewIEDir, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.pbViewOP, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.pbViewFF, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.pbViewMZ, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.pbViewNS, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.pbViewIE, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.pbOPOn, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.pbFFOn, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.pbMZOn, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.pbNSOn, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.pbIEOn, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tabConnection.ResumeLayout(False)
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox2.PerformLayout()
        CType(Me.pbShield, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tabServer.ResumeLayout(False)
        Me.gbServer.ResumeLayout(False)
        Me.GroupBox4.ResumeLayout(False)
        Me.GroupBox4.PerformLayout()
        Me.gbSyncInterval.ResumeLayout(False)
        Me.gbSyncInterval.PerformLayout()
        CType(Me.nudSyncInterval, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tabOptions.ResumeLayout(False)
        Me.gbOptions.ResumeLayout(False)
        Me.tabDisplay.ResumeLayout(False)
        Me.GroupBox3.ResumeLayout(False)
        Me.GroupBox5.ResumeLayout(False)
        Me.GroupBox5.PerformLayout()
        Me.gbLanguage.ResumeLayout(False)
        Me.gbLanguage.PerformLayout()
        Me.gbSearchPanel.ResumeLayout(False)
        CType(Me.nudDelayTime, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PictureBox4, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

End Class
