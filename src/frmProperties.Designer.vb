<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmProperties
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub
    Friend WithEvents TabControl1 As System.Windows.Forms.TabControl
    Friend WithEvents tabGeneral As System.Windows.Forms.TabPage
    Friend WithEvents tabWebDocument As System.Windows.Forms.TabPage
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents lblCreatedName As System.Windows.Forms.Label
    Friend WithEvents lblCreateDate As System.Windows.Forms.Label
    Friend WithEvents lblAccessDate As System.Windows.Forms.Label
    Friend WithEvents lblAccessedName As System.Windows.Forms.Label
    Friend WithEvents pbLinkIcon As System.Windows.Forms.PictureBox
    Friend WithEvents ImageList As System.Windows.Forms.ImageList
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents txtbName As System.Windows.Forms.TextBox
    Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox
    Friend WithEvents txtbName2 As System.Windows.Forms.TextBox
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents txtbLocation As System.Windows.Forms.TextBox
    Friend WithEvents txtbSize As System.Windows.Forms.TextBox
    Friend WithEvents txtbURL As System.Windows.Forms.TextBox
    Friend WithEvents btnClose As System.Windows.Forms.Button

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmProperties))
        Me.TabControl1 = New System.Windows.Forms.TabControl
        Me.tabGeneral = New System.Windows.Forms.TabPage
        Me.txtbSize = New System.Windows.Forms.TextBox
        Me.Label9 = New System.Windows.Forms.Label
        Me.txtbLocation = New System.Windows.Forms.TextBox
        Me.txtbName = New System.Windows.Forms.TextBox
        Me.lblAccessDate = New System.Windows.Forms.Label
        Me.lblAccessedName = New System.Windows.Forms.Label
        Me.lblCreateDate = New System.Windows.Forms.Label
        Me.lblCreatedName = New System.Windows.Forms.Label
        Me.Label3 = New System.Windows.Forms.Label
        Me.Label2 = New System.Windows.Forms.Label
        Me.Label1 = New System.Windows.Forms.Label
        Me.pbLinkIcon = New System.Windows.Forms.PictureBox
        Me.tabWebDocument = New System.Windows.Forms.TabPage
        Me.txtbURL = New System.Windows.Forms.TextBox
        Me.Label8 = New System.Windows.Forms.Label
        Me.txtbName2 = New System.Windows.Forms.TextBox
        Me.PictureBox1 = New System.Windows.Forms.PictureBox
        Me.Label7 = New System.Windows.Forms.Label
        Me.Label6 = New System.Windows.Forms.Label
        Me.ImageList = New System.Windows.Forms.ImageList(Me.components)
        Me.btnClose = New System.Windows.Forms.Button
        Me.TabControl1.SuspendLayout()
        Me.tabGeneral.SuspendLayout()
        CType(Me.pbLinkIcon, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tabWebDocument.SuspendLayout()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'TabControl1
        '
        Me.TabControl1.Controls.Add(Me.tabGeneral)
        Me.TabControl1.Controls.Add(Me.tabWebDocument)
        resources.ApplyResources(Me.TabControl1, "TabControl1")
        Me.TabControl1.Name = "TabControl1"
        Me.TabControl1.SelectedIndex = 0
        '
        'tabGeneral
        '
        Me.tabGeneral.BackColor = System.Drawing.SystemColors.ControlLightLight
        Me.tabGeneral.Controls.Add(Me.txtbSize)
        Me.tabGeneral.Controls.Add(Me.Label9)
        Me.tabGeneral.Controls.Add(Me.txtbLocation)
        Me.tabGeneral.Controls.Add(Me.txtbName)
        Me.tabGeneral.Controls.Add(Me.lblAccessDate)
        Me.tabGeneral.Controls.Add(Me.lblAccessedName)
        Me.tabGeneral.Controls.Add(Me.lblCreateDate)
        Me.tabGeneral.Controls.Add(Me.lblCreatedName)
        Me.tabGeneral.Controls.Add(Me.Label3)
        Me.tabGeneral.Controls.Add(Me.Label2)
        Me.tabGeneral.Controls.Add(Me.Label1)
        Me.tabGeneral.Controls.Add(Me.pbLinkIcon)
        resources.ApplyResources(Me.tabGeneral, "tabGeneral")
        Me.tabGeneral.Name = "tabGeneral"
        '
        'txtbSize
        '
        Me.txtbSize.BackColor = System.Drawing.SystemColors.ControlLightLight
        Me.txtbSize.BorderStyle = System.Windows.Forms.BorderStyle.None
        resources.ApplyResources(Me.txtbSize, "txtbSize")
        Me.txtbSize.Name = "txtbSize"
        '
        'Label9
        '
        Me.Label9.BackColor = System.Drawing.SystemColors.ControlLightLight
        resources.ApplyResources(Me.Label9, "Label9")
        Me.Label9.Name = "Label9"
        '
        'txtbLocation
        '
        Me.txtbLocation.BackColor = System.Drawing.SystemColors.ControlLightLight
        Me.txtbLocation.BorderStyle = System.Windows.Forms.BorderStyle.None
        resources.ApplyResources(Me.txtbLocation, "txtbLocation")
        Me.txtbLocation.Name = "txtbLocation"
        '
        'txtbName
        '
        Me.txtbName.BackColor = System.Drawing.SystemColors.ControlLightLight
        Me.txtbName.BorderStyle = System.Windows.Forms.BorderStyle.None
        resources.ApplyResources(Me.txtbName, "txtbName")
        Me.txtbName.Name = "txtbName"
        '
        'lblAccessDate
        '
        Me.lblAccessDate.BackColor = System.Drawing.SystemColors.ControlLightLight
        resources.ApplyResources(Me.lblAccessDate, "lblAccessDate")
        Me.lblAccessDate.Name = "lblAccessDate"
        '
        'lblAccessedName
        '
        Me.lblAccessedName.BackColor = System.Drawing.SystemColors.ControlLightLight
        resources.ApplyResources(Me.lblAccessedName, "lblAccessedName")
        Me.lblAccessedName.Name = "lblAccessedName"
        '
        'lblCreateDate
        '
        Me.lblCreateDate.BackColor = System.Drawing.SystemColors.ControlLightLight
        resources.ApplyResources(Me.lblCreateDate, "lblCreateDate")
        Me.lblCreateDate.Name = "lblCreateDate"
        '
        'lblCreatedName
        '
        Me.lblCreatedName.BackColor = System.Drawing.SystemColors.ControlLightLight
        resources.ApplyResources(Me.lblCreatedName, "lblCreatedName")
        Me.lblCreatedName.Name = "lblCreatedName"
        '
        'Label3
        '
        Me.Label3.BackColor = System.Drawing.Color.DarkGray
        Me.Label3.ForeColor = System.Drawing.SystemColors.ActiveCaptionText
        resources.ApplyResources(Me.Label3, "Label3")
        Me.Label3.Name = "Label3"
        '
        'Label2
        '
        Me.Label2.BackColor = System.Drawing.Color.DarkGray
        Me.Label2.ForeColor = System.Drawing.SystemColors.ActiveCaptionText
        resources.ApplyResources(Me.Label2, "Label2")
        Me.Label2.Name = "Label2"
        '
        'Label1
        '
        Me.Label1.BackColor = System.Drawing.SystemColors.ControlLightLight
        resources.ApplyResources(Me.Label1, "Label1")
        Me.Label1.Name = "Label1"
        '
        'pbLinkIcon
        '
        resources.ApplyResources(Me.pbLinkIcon, "pbLinkIcon")
        Me.pbLinkIcon.Name = "pbLinkIcon"
        Me.pbLinkIcon.TabStop = False
        '
        'tabWebDocument
        '
        Me.tabWebDocument.BackColor = System.Drawing.SystemColors.ControlLightLight
        Me.tabWebDocument.Controls.Add(Me.txtbURL)
        Me.tabWebDocument.Controls.Add(Me.Label8)
        Me.tabWebDocument.Controls.Add(Me.txtbName2)
        Me.tabWebDocument.Controls.Add(Me.PictureBox1)
        Me.tabWebDocument.Controls.Add(Me.Label7)
        Me.tabWebDocument.Controls.Add(Me.Label6)
        resources.ApplyResources(Me.tabWebDocument, "tabWebDocument")
        Me.tabWebDocument.Name = "tabWebDocument"
        '
        'txtbURL
        '
        Me.txtbURL.BackColor = System.Drawing.SystemColors.ControlLightLight
        Me.txtbURL.BorderStyle = System.Windows.Forms.BorderStyle.None
        resources.ApplyResources(Me.txtbURL, "txtbURL")
        Me.txtbURL.Name = "txtbURL"
        '
        'Label8
        '
        resources.ApplyResources(Me.Label8, "Label8")
        Me.Label8.Name = "Label8"
        '
        'txtbName2
        '
        Me.txtbName2.BackColor = System.Drawing.SystemColors.ControlLightLight
        Me.txtbName2.BorderStyle = System.Windows.Forms.BorderStyle.None
        resources.ApplyResources(Me.txtbName2, "txtbName2")
        Me.txtbName2.Name = "txtbName2"
        '
        'PictureBox1
        '
        resources.ApplyResources(Me.PictureBox1, "PictureBox1")
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.TabStop = False
        '
        'Label7
        '
        Me.Label7.BackColor = System.Drawing.Color.DarkGray
        Me.Label7.ForeColor = System.Drawing.SystemColors.ActiveCaptionText
        resources.ApplyResources(Me.Label7, "Label7")
        Me.Label7.Name = "Label7"
        '
        'Label6
        '
        Me.Label6.BackColor = System.Drawing.Color.DarkGray
        Me.Label6.ForeColor = System.Drawing.SystemColors.ActiveCaptionText
        resources.ApplyResources(Me.Label6, "Label6")
        Me.Label6.Name = "Label6"
        '
        'ImageList
        '
        Me.ImageList.ColorDepth = System.Windows.Forms.ColorDepth.Depth8Bit
        resources.ApplyResources(Me.ImageList, "ImageList")
        Me.ImageList.TransparentColor = System.Drawing.Color.Transparent
        '
        'btnClose
        '
        Me.btnClose.BackColor = System.Drawing.Color.WhiteSmoke
        Me.btnClose.DialogResult = System.Windows.Forms.DialogResult.Cancel
        resources.ApplyResources(Me.btnClose, "btnClose")
        Me.btnClose.Name = "btnClose"
        Me.btnClose.UseVisualStyleBackColor = False
        '
        'frmProperties
        '
        resources.ApplyResources(Me, "$this")
        Me.CancelButton = Me.btnClose
        Me.Controls.Add(Me.btnClose)
        Me.Controls.Add(Me.TabControl1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmProperties"
        Me.TopMost = True
        Me.TabControl1.ResumeLayout(False)
        Me.tabGeneral.ResumeLayout(False)
        Me.tabGeneral.PerformLayout()
        CType(Me.pbLinkIcon, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tabWebDocument.ResumeLayout(False)
        Me.tabWebDocument.PerformLayout()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
End Class
