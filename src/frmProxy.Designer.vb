<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmProxy
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    Friend WithEvents btnOK As System.Windows.Forms.Button
    Friend WithEvents GroupBox As System.Windows.Forms.GroupBox
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents txtbProxyUser As System.Windows.Forms.TextBox
    Friend WithEvents txtbProxyPassword As System.Windows.Forms.TextBox
    Friend WithEvents txtbProxyServer As System.Windows.Forms.TextBox
    Friend WithEvents txtbProxyRealm As System.Windows.Forms.TextBox
    Friend WithEvents ckbSavePassword As System.Windows.Forms.CheckBox
    Friend WithEvents chkContinueAutomaticSync As System.Windows.Forms.CheckBox
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmProxy))
        Me.GroupBox = New System.Windows.Forms.GroupBox
        Me.txtbProxyRealm = New System.Windows.Forms.TextBox
        Me.txtbProxyServer = New System.Windows.Forms.TextBox
        Me.Label6 = New System.Windows.Forms.Label
        Me.Label5 = New System.Windows.Forms.Label
        Me.btnOK = New System.Windows.Forms.Button
        Me.GroupBox1 = New System.Windows.Forms.GroupBox
        Me.chkContinueAutomaticSync = New System.Windows.Forms.CheckBox
        Me.ckbSavePassword = New System.Windows.Forms.CheckBox
        Me.Label8 = New System.Windows.Forms.Label
        Me.Label7 = New System.Windows.Forms.Label
        Me.txtbProxyPassword = New System.Windows.Forms.TextBox
        Me.txtbProxyUser = New System.Windows.Forms.TextBox
        Me.GroupBox2 = New System.Windows.Forms.GroupBox
        Me.Label4 = New System.Windows.Forms.Label
        Me.Label3 = New System.Windows.Forms.Label
        Me.Label2 = New System.Windows.Forms.Label
        Me.Label1 = New System.Windows.Forms.Label
        Me.GroupBox.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        Me.SuspendLayout()
        '
        'GroupBox
        '
        Me.GroupBox.AccessibleDescription = Nothing
        Me.GroupBox.AccessibleName = Nothing
        resources.ApplyResources(Me.GroupBox, "GroupBox")
        Me.GroupBox.BackColor = System.Drawing.SystemColors.Control
        Me.GroupBox.BackgroundImage = Nothing
        Me.GroupBox.Controls.Add(Me.txtbProxyRealm)
        Me.GroupBox.Controls.Add(Me.txtbProxyServer)
        Me.GroupBox.Controls.Add(Me.Label6)
        Me.GroupBox.Controls.Add(Me.Label5)
        Me.GroupBox.Font = Nothing
        Me.GroupBox.Name = "GroupBox"
        Me.GroupBox.TabStop = False
        '
        'txtbProxyRealm
        '
        Me.txtbProxyRealm.AccessibleDescription = Nothing
        Me.txtbProxyRealm.AccessibleName = Nothing
        resources.ApplyResources(Me.txtbProxyRealm, "txtbProxyRealm")
        Me.txtbProxyRealm.BackColor = System.Drawing.SystemColors.Control
        Me.txtbProxyRealm.BackgroundImage = Nothing
        Me.txtbProxyRealm.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.txtbProxyRealm.Font = Nothing
        Me.txtbProxyRealm.Name = "txtbProxyRealm"
        '
        'txtbProxyServer
        '
        Me.txtbProxyServer.AccessibleDescription = Nothing
        Me.txtbProxyServer.AccessibleName = Nothing
        resources.ApplyResources(Me.txtbProxyServer, "txtbProxyServer")
        Me.txtbProxyServer.BackColor = System.Drawing.SystemColors.Control
        Me.txtbProxyServer.BackgroundImage = Nothing
        Me.txtbProxyServer.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.txtbProxyServer.Font = Nothing
        Me.txtbProxyServer.Name = "txtbProxyServer"
        '
        'Label6
        '
        Me.Label6.AccessibleDescription = Nothing
        Me.Label6.AccessibleName = Nothing
        resources.ApplyResources(Me.Label6, "Label6")
        Me.Label6.Font = Nothing
        Me.Label6.Name = "Label6"
        '
        'Label5
        '
        Me.Label5.AccessibleDescription = Nothing
        Me.Label5.AccessibleName = Nothing
        resources.ApplyResources(Me.Label5, "Label5")
        Me.Label5.Font = Nothing
        Me.Label5.Name = "Label5"
        '
        'btnOK
        '
        Me.btnOK.AccessibleDescription = Nothing
        Me.btnOK.AccessibleName = Nothing
        resources.ApplyResources(Me.btnOK, "btnOK")
        Me.btnOK.BackColor = System.Drawing.SystemColors.ControlLightLight
        Me.btnOK.BackgroundImage = Nothing
        Me.btnOK.Font = Nothing
        Me.btnOK.Name = "btnOK"
        Me.btnOK.UseVisualStyleBackColor = False
        '
        'GroupBox1
        '
        Me.GroupBox1.AccessibleDescription = Nothing
        Me.GroupBox1.AccessibleName = Nothing
        resources.ApplyResources(Me.GroupBox1, "GroupBox1")
        Me.GroupBox1.BackColor = System.Drawing.SystemColors.Control
        Me.GroupBox1.BackgroundImage = Nothing
        Me.GroupBox1.Controls.Add(Me.chkContinueAutomaticSync)
        Me.GroupBox1.Controls.Add(Me.ckbSavePassword)
        Me.GroupBox1.Controls.Add(Me.Label8)
        Me.GroupBox1.Controls.Add(Me.Label7)
        Me.GroupBox1.Controls.Add(Me.txtbProxyPassword)
        Me.GroupBox1.Controls.Add(Me.txtbProxyUser)
        Me.GroupBox1.Font = Nothing
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.TabStop = False
        '
        'chkContinueAutomaticSync
        '
        Me.chkContinueAutomaticSync.AccessibleDescription = Nothing
        Me.chkContinueAutomaticSync.AccessibleName = Nothing
        resources.ApplyResources(Me.chkContinueAutomaticSync, "chkContinueAutomaticSync")
        Me.chkContinueAutomaticSync.BackgroundImage = Nothing
        Me.chkContinueAutomaticSync.Font = Nothing
        Me.chkContinueAutomaticSync.Name = "chkContinueAutomaticSync"
        '
        'ckbSavePassword
        '
        Me.ckbSavePassword.AccessibleDescription = Nothing
        Me.ckbSavePassword.AccessibleName = Nothing
        resources.ApplyResources(Me.ckbSavePassword, "ckbSavePassword")
        Me.ckbSavePassword.BackgroundImage = Nothing
        Me.ckbSavePassword.Font = Nothing
        Me.ckbSavePassword.Name = "ckbSavePassword"
        '
        'Label8
        '
        Me.Label8.AccessibleDescription = Nothing
        Me.Label8.AccessibleName = Nothing
        resources.ApplyResources(Me.Label8, "Label8")
        Me.Label8.Font = Nothing
        Me.Label8.Name = "Label8"
        '
        'Label7
        '
        Me.Label7.AccessibleDescription = Nothing
        Me.Label7.AccessibleName = Nothing
        resources.ApplyResources(Me.Label7, "Label7")
        Me.Label7.Font = Nothing
        Me.Label7.Name = "Label7"
        '
        'txtbProxyPassword
        '
        Me.txtbProxyPassword.AccessibleDescription = Nothing
        Me.txtbProxyPassword.AccessibleName = Nothing
        resources.ApplyResources(Me.txtbProxyPassword, "txtbProxyPassword")
        Me.txtbProxyPassword.BackgroundImage = Nothing
        Me.txtbProxyPassword.Font = Nothing
        Me.txtbProxyPassword.Name = "txtbProxyPassword"
        '
        'txtbProxyUser
        '
        Me.txtbProxyUser.AccessibleDescription = Nothing
        Me.txtbProxyUser.AccessibleName = Nothing
        resources.ApplyResources(Me.txtbProxyUser, "txtbProxyUser")
        Me.txtbProxyUser.BackgroundImage = Nothing
        Me.txtbProxyUser.Font = Nothing
        Me.txtbProxyUser.Name = "txtbProxyUser"
        '
        'GroupBox2
        '
        Me.GroupBox2.AccessibleDescription = Nothing
        Me.GroupBox2.AccessibleName = Nothing
        resources.ApplyResources(Me.GroupBox2, "GroupBox2")
        Me.GroupBox2.BackColor = System.Drawing.SystemColors.Control
        Me.GroupBox2.BackgroundImage = Nothing
        Me.GroupBox2.Controls.Add(Me.Label4)
        Me.GroupBox2.Controls.Add(Me.Label3)
        Me.GroupBox2.Controls.Add(Me.Label2)
        Me.GroupBox2.Font = Nothing
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.TabStop = False
        '
        'Label4
        '
        Me.Label4.AccessibleDescription = Nothing
        Me.Label4.AccessibleName = Nothing
        resources.ApplyResources(Me.Label4, "Label4")
        Me.Label4.Font = Nothing
        Me.Label4.Name = "Label4"
        '
        'Label3
        '
        Me.Label3.AccessibleDescription = Nothing
        Me.Label3.AccessibleName = Nothing
        resources.ApplyResources(Me.Label3, "Label3")
        Me.Label3.Font = Nothing
        Me.Label3.Name = "Label3"
        '
        'Label2
        '
        Me.Label2.AccessibleDescription = Nothing
        Me.Label2.AccessibleName = Nothing
        resources.ApplyResources(Me.Label2, "Label2")
        Me.Label2.Font = Nothing
        Me.Label2.Name = "Label2"
        '
        'Label1
        '
        Me.Label1.AccessibleDescription = Nothing
        Me.Label1.AccessibleName = Nothing
        resources.ApplyResources(Me.Label1, "Label1")
        Me.Label1.Font = Nothing
        Me.Label1.Name = "Label1"
        '
        'frmProxy
        '
        Me.AcceptButton = Me.btnOK
        Me.AccessibleDescription = Nothing
        Me.AccessibleName = Nothing
        resources.ApplyResources(Me, "$this")
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.BackgroundImage = Nothing
        Me.ControlBox = False
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.GroupBox2)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.btnOK)
        Me.Controls.Add(Me.GroupBox)
        Me.Font = Nothing
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = Nothing
        Me.Name = "frmProxy"
        Me.TopMost = True
        Me.GroupBox.ResumeLayout(False)
        Me.GroupBox.PerformLayout()
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.GroupBox2.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

End Class
