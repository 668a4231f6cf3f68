<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmUpdate
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub
    Friend WithEvents pnlUpgrade As System.Windows.Forms.Panel
    Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents btnDownload As System.Windows.Forms.Button
    Friend WithEvents ckbDontAskAgain As System.Windows.Forms.CheckBox
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents lblDownloading As System.Windows.Forms.Label
    Friend WithEvents llReleaseNotes As System.Windows.Forms.LinkLabel

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmUpdate))
        Me.pnlUpgrade = New System.Windows.Forms.Panel
        Me.lblDownloading = New System.Windows.Forms.Label
        Me.llReleaseNotes = New System.Windows.Forms.LinkLabel
        Me.ckbDontAskAgain = New System.Windows.Forms.CheckBox
        Me.btnCancel = New System.Windows.Forms.Button
        Me.btnDownload = New System.Windows.Forms.Button
        Me.PictureBox1 = New System.Windows.Forms.PictureBox
        Me.Label4 = New System.Windows.Forms.Label
        Me.pnlUpgrade.SuspendLayout()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'pnlUpgrade
        '
        Me.pnlUpgrade.BackColor = System.Drawing.Color.WhiteSmoke
        Me.pnlUpgrade.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.pnlUpgrade.Controls.Add(Me.lblDownloading)
        Me.pnlUpgrade.Controls.Add(Me.llReleaseNotes)
        Me.pnlUpgrade.Controls.Add(Me.ckbDontAskAgain)
        Me.pnlUpgrade.Controls.Add(Me.btnCancel)
        Me.pnlUpgrade.Controls.Add(Me.btnDownload)
        Me.pnlUpgrade.Controls.Add(Me.PictureBox1)
        Me.pnlUpgrade.Controls.Add(Me.Label4)
        resources.ApplyResources(Me.pnlUpgrade, "pnlUpgrade")
        Me.pnlUpgrade.Name = "pnlUpgrade"
        '
        'lblDownloading
        '
        resources.ApplyResources(Me.lblDownloading, "lblDownloading")
        Me.lblDownloading.Name = "lblDownloading"
        '
        'llReleaseNotes
        '
        resources.ApplyResources(Me.llReleaseNotes, "llReleaseNotes")
        Me.llReleaseNotes.Name = "llReleaseNotes"
        Me.llReleaseNotes.TabStop = True
        Me.llReleaseNotes.Tag = "download/releasenotes.html"
        '
        'ckbDontAskAgain
        '
        resources.ApplyResources(Me.ckbDontAskAgain, "ckbDontAskAgain")
        Me.ckbDontAskAgain.Name = "ckbDontAskAgain"
        Me.ckbDontAskAgain.UseVisualStyleBackColor = True
        '
        'btnCancel
        '
        resources.ApplyResources(Me.btnCancel, "btnCancel")
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.UseVisualStyleBackColor = True
        '
        'btnDownload
        '
        resources.ApplyResources(Me.btnDownload, "btnDownload")
        Me.btnDownload.Name = "btnDownload"
        Me.btnDownload.UseVisualStyleBackColor = True
        '
        'PictureBox1
        '
        Me.PictureBox1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        resources.ApplyResources(Me.PictureBox1, "PictureBox1")
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.TabStop = False
        '
        'Label4
        '
        resources.ApplyResources(Me.Label4, "Label4")
        Me.Label4.Name = "Label4"
        '
        'frmUpdate
        '
        resources.ApplyResources(Me, "$this")
        Me.ControlBox = False
        Me.Controls.Add(Me.pnlUpgrade)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmUpdate"
        Me.ShowInTaskbar = False
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide
        Me.TopMost = True
        Me.pnlUpgrade.ResumeLayout(False)
        Me.pnlUpgrade.PerformLayout()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
End Class
