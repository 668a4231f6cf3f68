Partial Class frmStatus
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox
    Friend WithEvents btnTestButton As System.Windows.Forms.Button
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents txtbLastSynced As System.Windows.Forms.TextBox
    Friend WithEvents txtbStatusMessage As System.Windows.Forms.TextBox
    Friend WithEvents Button3 As System.Windows.Forms.Button
    Friend WithEvents lblProgress As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents txtbUptime As System.Windows.Forms.TextBox
    Friend WithEvents txtbRunningSince As System.Windows.Forms.TextBox
    Friend WithEvents llViewAccount As System.Windows.Forms.LinkLabel
    Friend WithEvents tmrStatus As System.Windows.Forms.Timer
    Friend WithEvents lblTitle As System.Windows.Forms.Label
    Friend WithEvents lblStatus1 As System.Windows.Forms.Label
    Friend WithEvents lblStatus2 As System.Windows.Forms.Label
    Friend WithEvents lblState As System.Windows.Forms.Label
    Friend WithEvents txtbState As System.Windows.Forms.TextBox
    Friend WithEvents txtbTimerInterval As System.Windows.Forms.TextBox
    Friend WithEvents lblTimer As System.Windows.Forms.Label
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmStatus))
        Me.lblProgress = New System.Windows.Forms.Label()
        Me.llViewAccount = New System.Windows.Forms.LinkLabel()
        Me.lblTitle = New System.Windows.Forms.Label()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.lblStatus2 = New System.Windows.Forms.Label()
        Me.lblStatus1 = New System.Windows.Forms.Label()
        Me.txtbUptime = New System.Windows.Forms.TextBox()
        Me.txtbRunningSince = New System.Windows.Forms.TextBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.txtbStatusMessage = New System.Windows.Forms.TextBox()
        Me.txtbLastSynced = New System.Windows.Forms.TextBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.PictureBox1 = New System.Windows.Forms.PictureBox()
        Me.Button3 = New System.Windows.Forms.Button()
        Me.tmrStatus = New System.Windows.Forms.Timer(Me.components)
        Me.lblState = New System.Windows.Forms.Label()
        Me.txtbState = New System.Windows.Forms.TextBox()
        Me.txtbTimerInterval = New System.Windows.Forms.TextBox()
        Me.lblTimer = New System.Windows.Forms.Label()
        Me.btnTestButton = New System.Windows.Forms.Button()
        Me.Panel1.SuspendLayout()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'lblProgress
        '
        Me.lblProgress.BackColor = System.Drawing.Color.Transparent
        resources.ApplyResources(Me.lblProgress, "lblProgress")
        Me.lblProgress.Name = "lblProgress"
        '
        'llViewAccount
        '
        Me.llViewAccount.BackColor = System.Drawing.Color.Transparent
        resources.ApplyResources(Me.llViewAccount, "llViewAccount")
        Me.llViewAccount.Name = "llViewAccount"
        Me.llViewAccount.TabStop = True
        Me.llViewAccount.UseCompatibleTextRendering = True
        '
        'lblTitle
        '
        Me.lblTitle.BackColor = System.Drawing.Color.Transparent
        resources.ApplyResources(Me.lblTitle, "lblTitle")
        Me.lblTitle.Name = "lblTitle"
        '
        'Panel1
        '
        Me.Panel1.BackColor = System.Drawing.Color.White
        Me.Panel1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel1.Controls.Add(Me.lblStatus2)
        Me.Panel1.Controls.Add(Me.lblStatus1)
        Me.Panel1.Controls.Add(Me.txtbUptime)
        Me.Panel1.Controls.Add(Me.txtbRunningSince)
        Me.Panel1.Controls.Add(Me.Label3)
        Me.Panel1.Controls.Add(Me.Label4)
        Me.Panel1.Controls.Add(Me.txtbStatusMessage)
        Me.Panel1.Controls.Add(Me.txtbLastSynced)
        Me.Panel1.Controls.Add(Me.Label2)
        Me.Panel1.Controls.Add(Me.lblProgress)
        Me.Panel1.Controls.Add(Me.llViewAccount)
        Me.Panel1.Controls.Add(Me.PictureBox1)
        Me.Panel1.Controls.Add(Me.lblTitle)
        resources.ApplyResources(Me.Panel1, "Panel1")
        Me.Panel1.Name = "Panel1"
        '
        'lblStatus2
        '
        Me.lblStatus2.BackColor = System.Drawing.Color.Transparent
        resources.ApplyResources(Me.lblStatus2, "lblStatus2")
        Me.lblStatus2.Name = "lblStatus2"
        '
        'lblStatus1
        '
        Me.lblStatus1.BackColor = System.Drawing.Color.Transparent
        resources.ApplyResources(Me.lblStatus1, "lblStatus1")
        Me.lblStatus1.Name = "lblStatus1"
        '
        'txtbUptime
        '
        resources.ApplyResources(Me.txtbUptime, "txtbUptime")
        Me.txtbUptime.Name = "txtbUptime"
        '
        'txtbRunningSince
        '
        resources.ApplyResources(Me.txtbRunningSince, "txtbRunningSince")
        Me.txtbRunningSince.Name = "txtbRunningSince"
        '
        'Label3
        '
        Me.Label3.BackColor = System.Drawing.Color.Transparent
        resources.ApplyResources(Me.Label3, "Label3")
        Me.Label3.Name = "Label3"
        '
        'Label4
        '
        Me.Label4.BackColor = System.Drawing.Color.Transparent
        resources.ApplyResources(Me.Label4, "Label4")
        Me.Label4.Name = "Label4"
        '
        'txtbStatusMessage
        '
        resources.ApplyResources(Me.txtbStatusMessage, "txtbStatusMessage")
        Me.txtbStatusMessage.Name = "txtbStatusMessage"
        '
        'txtbLastSynced
        '
        resources.ApplyResources(Me.txtbLastSynced, "txtbLastSynced")
        Me.txtbLastSynced.Name = "txtbLastSynced"
        '
        'Label2
        '
        Me.Label2.BackColor = System.Drawing.Color.Transparent
        resources.ApplyResources(Me.Label2, "Label2")
        Me.Label2.Name = "Label2"
        '
        'PictureBox1
        '
        Me.PictureBox1.BackColor = System.Drawing.Color.Transparent
        resources.ApplyResources(Me.PictureBox1, "PictureBox1")
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.TabStop = False
        '
        'Button3
        '
        Me.Button3.BackColor = System.Drawing.Color.WhiteSmoke
        resources.ApplyResources(Me.Button3, "Button3")
        Me.Button3.Name = "Button3"
        Me.Button3.UseVisualStyleBackColor = False
        '
        'lblState
        '
        Me.lblState.BackColor = System.Drawing.Color.Transparent
        resources.ApplyResources(Me.lblState, "lblState")
        Me.lblState.Name = "lblState"
        '
        'txtbState
        '
        Me.txtbState.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        resources.ApplyResources(Me.txtbState, "txtbState")
        Me.txtbState.Name = "txtbState"
        '
        'txtbTimerInterval
        '
        Me.txtbTimerInterval.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        resources.ApplyResources(Me.txtbTimerInterval, "txtbTimerInterval")
        Me.txtbTimerInterval.Name = "txtbTimerInterval"
        '
        'lblTimer
        '
        Me.lblTimer.BackColor = System.Drawing.Color.Transparent
        resources.ApplyResources(Me.lblTimer, "lblTimer")
        Me.lblTimer.Name = "lblTimer"
        '
        'btnTestButton
        '
        resources.ApplyResources(Me.btnTestButton, "btnTestButton")
        Me.btnTestButton.Name = "btnTestButton"
        Me.btnTestButton.UseVisualStyleBackColor = True
        '
        'frmStatus
        '
        resources.ApplyResources(Me, "$this")
        Me.ControlBox = False
        Me.Controls.Add(Me.btnTestButton)
        Me.Controls.Add(Me.txtbState)
        Me.Controls.Add(Me.txtbTimerInterval)
        Me.Controls.Add(Me.lblState)
        Me.Controls.Add(Me.Button3)
        Me.Controls.Add(Me.Panel1)
        Me.Controls.Add(Me.lblTimer)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.Name = "frmStatus"
        Me.TopMost = True
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

End Class
