<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmIntroMerge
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmIntroMerge))
        Me.GroupBox = New System.Windows.Forms.GroupBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.rbMerge = New System.Windows.Forms.RadioButton()
        Me.ckbDoNotAsk = New System.Windows.Forms.CheckBox()
        Me.PictureBox1 = New System.Windows.Forms.PictureBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.rbOverwriteServer = New System.Windows.Forms.RadioButton()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.rbOverwriteLocal = New System.Windows.Forms.RadioButton()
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
        Me.GroupBox.Controls.Add(Me.Label2)
        Me.GroupBox.Controls.Add(Me.rbMerge)
        Me.GroupBox.Controls.Add(Me.ckbDoNotAsk)
        Me.GroupBox.Controls.Add(Me.PictureBox1)
        Me.GroupBox.Controls.Add(Me.Label5)
        Me.GroupBox.Controls.Add(Me.rbOverwriteServer)
        Me.GroupBox.Controls.Add(Me.Label4)
        Me.GroupBox.Controls.Add(Me.Label3)
        Me.GroupBox.Controls.Add(Me.rbOverwriteLocal)
        Me.GroupBox.Controls.Add(Me.lblPleaseChoose)
        Me.GroupBox.Controls.Add(Me.lblBookmarks)
        resources.ApplyResources(Me.GroupBox, "GroupBox")
        Me.GroupBox.Name = "GroupBox"
        Me.GroupBox.TabStop = False
        '
        'Label2
        '
        Me.Label2.ForeColor = System.Drawing.SystemColors.ControlDarkDark
        resources.ApplyResources(Me.Label2, "Label2")
        Me.Label2.Name = "Label2"
        '
        'rbMerge
        '
        resources.ApplyResources(Me.rbMerge, "rbMerge")
        Me.rbMerge.ForeColor = System.Drawing.SystemColors.MenuText
        Me.rbMerge.Name = "rbMerge"
        '
        'ckbDoNotAsk
        '
        resources.ApplyResources(Me.ckbDoNotAsk, "ckbDoNotAsk")
        Me.ckbDoNotAsk.Name = "ckbDoNotAsk"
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
        'Label4
        '
        Me.Label4.ForeColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        resources.ApplyResources(Me.Label4, "Label4")
        Me.Label4.Name = "Label4"
        '
        'Label3
        '
        Me.Label3.ForeColor = System.Drawing.SystemColors.ControlDarkDark
        resources.ApplyResources(Me.Label3, "Label3")
        Me.Label3.Name = "Label3"
        '
        'rbOverwriteLocal
        '
        Me.rbOverwriteLocal.Checked = True
        resources.ApplyResources(Me.rbOverwriteLocal, "rbOverwriteLocal")
        Me.rbOverwriteLocal.ForeColor = System.Drawing.SystemColors.MenuText
        Me.rbOverwriteLocal.Name = "rbOverwriteLocal"
        Me.rbOverwriteLocal.TabStop = True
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
        'frmIntroMerge
        '
        Me.AcceptButton = Me.btnOK
        resources.ApplyResources(Me, "$this")
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.ControlBox = False
        Me.Controls.Add(Me.btnOK)
        Me.Controls.Add(Me.GroupBox)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Name = "frmIntroMerge"
        Me.TopMost = True
        Me.GroupBox.ResumeLayout(False)
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents btnOK As System.Windows.Forms.Button
    Friend WithEvents lblBookmarks As System.Windows.Forms.Label
    Friend WithEvents rbOverwriteServer As System.Windows.Forms.RadioButton
    Friend WithEvents rbOverwriteLocal As System.Windows.Forms.RadioButton
    Friend WithEvents lblPleaseChoose As System.Windows.Forms.Label
    Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox
    Friend WithEvents GroupBox As System.Windows.Forms.GroupBox
    Friend WithEvents ckbDoNotAsk As System.Windows.Forms.CheckBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents rbMerge As System.Windows.Forms.RadioButton
End Class
