<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmAbout
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmAbout))
        Me.Panel2 = New System.Windows.Forms.Panel()
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.TextBox1 = New System.Windows.Forms.TextBox()
        Me.Panel5 = New System.Windows.Forms.Panel()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.txtbUpdateVersion = New System.Windows.Forms.Label()
        Me.txtbSerialNumber = New System.Windows.Forms.Label()
        Me.lblUpdateVersion = New System.Windows.Forms.Label()
        Me.lblSerialNumber = New System.Windows.Forms.Label()
        Me.txtbServiceRelease = New System.Windows.Forms.Label()
        Me.lblServiceRelease = New System.Windows.Forms.Label()
        Me.txtbClientVersion = New System.Windows.Forms.Label()
        Me.lblClientVersion = New System.Windows.Forms.Label()
        Me.Button1 = New System.Windows.Forms.Button()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.LinkLabel = New System.Windows.Forms.LinkLabel()
        Me.pbBMSLogo = New System.Windows.Forms.PictureBox()
        Me.PictureBox2 = New System.Windows.Forms.PictureBox()
        Me.Panel2.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        CType(Me.pbBMSLogo, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PictureBox2, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'Panel2
        '
        Me.Panel2.BackColor = System.Drawing.Color.White
        Me.Panel2.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel2.Controls.Add(Me.GroupBox2)
        Me.Panel2.Controls.Add(Me.GroupBox1)
        Me.Panel2.Controls.Add(Me.Button1)
        Me.Panel2.Controls.Add(Me.Label3)
        Me.Panel2.Controls.Add(Me.LinkLabel)
        Me.Panel2.Controls.Add(Me.pbBMSLogo)
        Me.Panel2.Controls.Add(Me.PictureBox2)
        resources.ApplyResources(Me.Panel2, "Panel2")
        Me.Panel2.Name = "Panel2"
        '
        'GroupBox2
        '
        Me.GroupBox2.BackColor = System.Drawing.Color.White
        Me.GroupBox2.Controls.Add(Me.TextBox1)
        Me.GroupBox2.Controls.Add(Me.Panel5)
        Me.GroupBox2.Controls.Add(Me.Label4)
        resources.ApplyResources(Me.GroupBox2, "GroupBox2")
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.TabStop = False
        '
        'TextBox1
        '
        Me.TextBox1.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.TextBox1.ForeColor = System.Drawing.Color.Gray
        resources.ApplyResources(Me.TextBox1, "TextBox1")
        Me.TextBox1.Name = "TextBox1"
        '
        'Panel5
        '
        Me.Panel5.BackColor = System.Drawing.Color.LightGray
        Me.Panel5.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Panel5.ForeColor = System.Drawing.SystemColors.ControlText
        resources.ApplyResources(Me.Panel5, "Panel5")
        Me.Panel5.Name = "Panel5"
        '
        'Label4
        '
        Me.Label4.BackColor = System.Drawing.Color.Transparent
        resources.ApplyResources(Me.Label4, "Label4")
        Me.Label4.ForeColor = System.Drawing.Color.Gray
        Me.Label4.Name = "Label4"
        '
        'GroupBox1
        '
        Me.GroupBox1.BackColor = System.Drawing.Color.White
        Me.GroupBox1.Controls.Add(Me.txtbUpdateVersion)
        Me.GroupBox1.Controls.Add(Me.txtbSerialNumber)
        Me.GroupBox1.Controls.Add(Me.lblUpdateVersion)
        Me.GroupBox1.Controls.Add(Me.lblSerialNumber)
        Me.GroupBox1.Controls.Add(Me.txtbServiceRelease)
        Me.GroupBox1.Controls.Add(Me.lblServiceRelease)
        Me.GroupBox1.Controls.Add(Me.txtbClientVersion)
        Me.GroupBox1.Controls.Add(Me.lblClientVersion)
        resources.ApplyResources(Me.GroupBox1, "GroupBox1")
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.TabStop = False
        '
        'txtbUpdateVersion
        '
        Me.txtbUpdateVersion.BackColor = System.Drawing.Color.Transparent
        resources.ApplyResources(Me.txtbUpdateVersion, "txtbUpdateVersion")
        Me.txtbUpdateVersion.Name = "txtbUpdateVersion"
        '
        'txtbSerialNumber
        '
        Me.txtbSerialNumber.BackColor = System.Drawing.Color.Transparent
        resources.ApplyResources(Me.txtbSerialNumber, "txtbSerialNumber")
        Me.txtbSerialNumber.Name = "txtbSerialNumber"
        '
        'lblUpdateVersion
        '
        Me.lblUpdateVersion.BackColor = System.Drawing.Color.Transparent
        resources.ApplyResources(Me.lblUpdateVersion, "lblUpdateVersion")
        Me.lblUpdateVersion.Name = "lblUpdateVersion"
        '
        'lblSerialNumber
        '
        Me.lblSerialNumber.BackColor = System.Drawing.Color.Transparent
        resources.ApplyResources(Me.lblSerialNumber, "lblSerialNumber")
        Me.lblSerialNumber.Name = "lblSerialNumber"
        '
        'txtbServiceRelease
        '
        Me.txtbServiceRelease.BackColor = System.Drawing.Color.Transparent
        resources.ApplyResources(Me.txtbServiceRelease, "txtbServiceRelease")
        Me.txtbServiceRelease.Name = "txtbServiceRelease"
        '
        'lblServiceRelease
        '
        Me.lblServiceRelease.BackColor = System.Drawing.Color.Transparent
        resources.ApplyResources(Me.lblServiceRelease, "lblServiceRelease")
        Me.lblServiceRelease.Name = "lblServiceRelease"
        '
        'txtbClientVersion
        '
        Me.txtbClientVersion.BackColor = System.Drawing.Color.Transparent
        resources.ApplyResources(Me.txtbClientVersion, "txtbClientVersion")
        Me.txtbClientVersion.Name = "txtbClientVersion"
        '
        'lblClientVersion
        '
        Me.lblClientVersion.BackColor = System.Drawing.Color.Transparent
        resources.ApplyResources(Me.lblClientVersion, "lblClientVersion")
        Me.lblClientVersion.Name = "lblClientVersion"
        '
        'Button1
        '
        Me.Button1.BackColor = System.Drawing.Color.WhiteSmoke
        resources.ApplyResources(Me.Button1, "Button1")
        Me.Button1.Name = "Button1"
        Me.Button1.UseVisualStyleBackColor = False
        '
        'Label3
        '
        Me.Label3.BackColor = System.Drawing.Color.Transparent
        resources.ApplyResources(Me.Label3, "Label3")
        Me.Label3.Name = "Label3"
        '
        'LinkLabel
        '
        Me.LinkLabel.BackColor = System.Drawing.Color.Transparent
        resources.ApplyResources(Me.LinkLabel, "LinkLabel")
        Me.LinkLabel.Name = "LinkLabel"
        Me.LinkLabel.TabStop = True
        '
        'pbBMSLogo
        '
        Me.pbBMSLogo.Cursor = System.Windows.Forms.Cursors.Hand
        resources.ApplyResources(Me.pbBMSLogo, "pbBMSLogo")
        Me.pbBMSLogo.Name = "pbBMSLogo"
        Me.pbBMSLogo.TabStop = False
        '
        'PictureBox2
        '
        Me.PictureBox2.BackColor = System.Drawing.Color.Transparent
        resources.ApplyResources(Me.PictureBox2, "PictureBox2")
        Me.PictureBox2.Name = "PictureBox2"
        Me.PictureBox2.TabStop = False
        '
        'frmAbout
        '
        resources.ApplyResources(Me, "$this")
        Me.BackColor = System.Drawing.Color.White
        Me.Controls.Add(Me.Panel2)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmAbout"
        Me.TopMost = True
        Me.Panel2.ResumeLayout(False)
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox2.PerformLayout()
        Me.GroupBox1.ResumeLayout(False)
        CType(Me.pbBMSLogo, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PictureBox2, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents Panel2 As System.Windows.Forms.Panel
    Friend WithEvents Button1 As System.Windows.Forms.Button
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents PictureBox2 As System.Windows.Forms.PictureBox
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents txtbUpdateVersion As System.Windows.Forms.Label
    Friend WithEvents txtbSerialNumber As System.Windows.Forms.Label
    Friend WithEvents lblUpdateVersion As System.Windows.Forms.Label
    Friend WithEvents lblSerialNumber As System.Windows.Forms.Label
    Friend WithEvents txtbServiceRelease As System.Windows.Forms.Label
    Friend WithEvents lblServiceRelease As System.Windows.Forms.Label
    Friend WithEvents txtbClientVersion As System.Windows.Forms.Label
    Friend WithEvents lblClientVersion As System.Windows.Forms.Label
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents Panel5 As System.Windows.Forms.Panel
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents LinkLabel As System.Windows.Forms.LinkLabel
    Friend WithEvents TextBox1 As System.Windows.Forms.TextBox
    Friend WithEvents pbBMSLogo As System.Windows.Forms.PictureBox
End Class
