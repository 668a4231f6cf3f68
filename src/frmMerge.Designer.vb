<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmMerge
    Inherits System.Windows.Forms.Form

    'Das Formular überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Wird vom Windows Form-Designer benötigt.
    Private components As System.ComponentModel.IContainer

    'Hinweis: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
    'Das Bearbeiten ist mit dem Windows Form-Designer möglich.  
    'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmMerge))
        Me.GroupBox = New System.Windows.Forms.GroupBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.PictureBox1 = New System.Windows.Forms.PictureBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.rbOverwriteServer = New System.Windows.Forms.RadioButton()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.rbOverwriteLocal = New System.Windows.Forms.RadioButton()
        Me.rbMerge = New System.Windows.Forms.RadioButton()
        Me.lblPleaseChoose = New System.Windows.Forms.Label()
        Me.lblBookmarks = New System.Windows.Forms.Label()
        Me.btnOK = New System.Windows.Forms.Button()
        Me.GroupBox.SuspendLayout()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'GroupBox
        '
        Me.GroupBox.BackColor = System.Drawing.SystemColors.Control
        Me.GroupBox.Controls.Add(Me.Label4)
        Me.GroupBox.Controls.Add(Me.PictureBox1)
        Me.GroupBox.Controls.Add(Me.Label5)
        Me.GroupBox.Controls.Add(Me.rbOverwriteServer)
        Me.GroupBox.Controls.Add(Me.Label3)
        Me.GroupBox.Controls.Add(Me.Label2)
        Me.GroupBox.Controls.Add(Me.rbOverwriteLocal)
        Me.GroupBox.Controls.Add(Me.rbMerge)
        Me.GroupBox.Controls.Add(Me.lblPleaseChoose)
        Me.GroupBox.Controls.Add(Me.lblBookmarks)
        resources.ApplyResources(Me.GroupBox, "GroupBox")
        Me.GroupBox.Name = "GroupBox"
        Me.GroupBox.TabStop = False
        '
        'Label4
        '
        resources.ApplyResources(Me.Label4, "Label4")
        Me.Label4.Name = "Label4"
        '
        'PictureBox1
        '
        resources.ApplyResources(Me.PictureBox1, "PictureBox1")
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.TabStop = False
        '
        'Label5
        '
        Me.Label5.ForeColor = System.Drawing.SystemColors.ControlDarkDark
        resources.ApplyResources(Me.Label5, "Label5")
        Me.Label5.Name = "Label5"
        '
        'rbOverwriteServer
        '
        resources.ApplyResources(Me.rbOverwriteServer, "rbOverwriteServer")
        Me.rbOverwriteServer.ForeColor = System.Drawing.SystemColors.MenuText
        Me.rbOverwriteServer.Name = "rbOverwriteServer"
        '
        'Label3
        '
        Me.Label3.ForeColor = System.Drawing.SystemColors.ControlDarkDark
        resources.ApplyResources(Me.Label3, "Label3")
        Me.Label3.Name = "Label3"
        '
        'Label2
        '
        Me.Label2.ForeColor = System.Drawing.SystemColors.ControlDarkDark
        resources.ApplyResources(Me.Label2, "Label2")
        Me.Label2.Name = "Label2"
        '
        'rbOverwriteLocal
        '
        resources.ApplyResources(Me.rbOverwriteLocal, "rbOverwriteLocal")
        Me.rbOverwriteLocal.ForeColor = System.Drawing.SystemColors.MenuText
        Me.rbOverwriteLocal.Name = "rbOverwriteLocal"
        '
        'rbMerge
        '
        Me.rbMerge.Checked = True
        resources.ApplyResources(Me.rbMerge, "rbMerge")
        Me.rbMerge.ForeColor = System.Drawing.SystemColors.MenuText
        Me.rbMerge.Name = "rbMerge"
        Me.rbMerge.TabStop = True
        '
        'lblPleaseChoose
        '
        resources.ApplyResources(Me.lblPleaseChoose, "lblPleaseChoose")
        Me.lblPleaseChoose.Name = "lblPleaseChoose"
        '
        'lblBookmarks
        '
        resources.ApplyResources(Me.lblBookmarks, "lblBookmarks")
        Me.lblBookmarks.Name = "lblBookmarks"
        '
        'btnOK
        '
        Me.btnOK.BackColor = System.Drawing.SystemColors.ControlLightLight
        resources.ApplyResources(Me.btnOK, "btnOK")
        Me.btnOK.Name = "btnOK"
        Me.btnOK.UseVisualStyleBackColor = False
        '
        'frmMerge
        '
        Me.AcceptButton = Me.btnOK
        resources.ApplyResources(Me, "$this")
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.ControlBox = False
        Me.Controls.Add(Me.btnOK)
        Me.Controls.Add(Me.GroupBox)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Name = "frmMerge"
        Me.TopMost = True
        Me.GroupBox.ResumeLayout(False)
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents btnOK As System.Windows.Forms.Button
    Friend WithEvents lblBookmarks As System.Windows.Forms.Label
    Friend WithEvents rbOverwriteServer As System.Windows.Forms.RadioButton
    Friend WithEvents rbOverwriteLocal As System.Windows.Forms.RadioButton
    Friend WithEvents rbMerge As System.Windows.Forms.RadioButton
    Friend WithEvents lblPleaseChoose As System.Windows.Forms.Label
    Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox
    Friend WithEvents GroupBox As System.Windows.Forms.GroupBox
End Class
