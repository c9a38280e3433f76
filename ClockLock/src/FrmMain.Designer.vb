Partial Class FrmMain
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Overriden dispose method that cleans up our resources..
    ''' </summary>
    ''' <param name="disposing">A value that indicates whether we are calling this from some other managed code or from
    ''' our own destruct method.</param>
    ''' <remarks>Any managed will have "disposing" set to true.</remarks>
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not components Is Nothing Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    Private components As System.ComponentModel.IContainer

    <Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(FrmMain))
        Me.checkedListBox1 = New System.Windows.Forms.CheckedListBox()
        Me.btnOk = New System.Windows.Forms.Button()
        Me.gpb1 = New System.Windows.Forms.GroupBox()
        Me.PictureBox2 = New System.Windows.Forms.PictureBox()
        Me.dtpFrom1 = New System.Windows.Forms.DateTimePicker()
        Me.lblFrom1 = New System.Windows.Forms.Label()
        Me.lblTo1 = New System.Windows.Forms.Label()
        Me.dtpTo1 = New System.Windows.Forms.DateTimePicker()
        Me.MainMenuAutoLogOff = New System.Windows.Forms.MainMenu()
        Me.mnuApplication = New System.Windows.Forms.MenuItem()
        Me.mnuSave = New System.Windows.Forms.MenuItem()
        Me.mnuToggleService = New System.Windows.Forms.MenuItem()
        Me.MenuItem2 = New System.Windows.Forms.MenuItem()
        Me.mnuExit = New System.Windows.Forms.MenuItem()
        Me.mnuHelp = New System.Windows.Forms.MenuItem()
        Me.mnuLicense = New System.Windows.Forms.MenuItem()
        Me.mnuAbout = New System.Windows.Forms.MenuItem()
        Me.btnApply = New System.Windows.Forms.Button()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.PictureBox1 = New System.Windows.Forms.PictureBox()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.btnControlService = New System.Windows.Forms.Button()
        Me.PictureBox3 = New System.Windows.Forms.PictureBox()
        Me.lblStatus = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.pnlInfo = New System.Windows.Forms.Panel()
        Me.lblLicInvalid = New System.Windows.Forms.LinkLabel()
        Me.PictureBox4 = New System.Windows.Forms.PictureBox()
        Me.gpb1.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        Me.Panel1.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        Me.pnlInfo.SuspendLayout()
        Me.SuspendLayout()
        '
        'checkedListBox1
        '
        Me.checkedListBox1.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.checkedListBox1.Location = New System.Drawing.Point(200, 29)
        Me.checkedListBox1.Name = "checkedListBox1"
        Me.checkedListBox1.Size = New System.Drawing.Size(352, 68)
        Me.checkedListBox1.TabIndex = 6
        Me.checkedListBox1.ThreeDCheckBoxes = True
        '
        'btnOk
        '
        Me.btnOk.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnOk.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnOk.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnOk.Location = New System.Drawing.Point(492, 292)
        Me.btnOk.Name = "btnOk"
        Me.btnOk.TabIndex = 5
        Me.btnOk.Tag = ""
        Me.btnOk.Text = "Close"
        '
        'gpb1
        '
        Me.gpb1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.gpb1.Controls.Add(Me.PictureBox2)
        Me.gpb1.Controls.Add(Me.dtpFrom1)
        Me.gpb1.Controls.Add(Me.lblFrom1)
        Me.gpb1.Controls.Add(Me.lblTo1)
        Me.gpb1.Controls.Add(Me.dtpTo1)
        Me.gpb1.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.gpb1.Location = New System.Drawing.Point(208, 192)
        Me.gpb1.Name = "gpb1"
        Me.gpb1.Size = New System.Drawing.Size(360, 96)
        Me.gpb1.TabIndex = 8
        Me.gpb1.TabStop = False
        Me.gpb1.Text = "Unrestricted Access Time (All Users)"
        '
        'PictureBox2
        '
        Me.PictureBox2.Image = CType(resources.GetObject("PictureBox2.Image"), System.Drawing.Image)
        Me.PictureBox2.Location = New System.Drawing.Point(8, 24)
        Me.PictureBox2.Name = "PictureBox2"
        Me.PictureBox2.Size = New System.Drawing.Size(64, 64)
        Me.PictureBox2.SizeMode = System.Windows.Forms.PictureBoxSizeMode.CenterImage
        Me.PictureBox2.TabIndex = 2
        Me.PictureBox2.TabStop = False
        '
        'dtpFrom1
        '
        Me.dtpFrom1.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.dtpFrom1.CustomFormat = ""
        Me.dtpFrom1.Format = System.Windows.Forms.DateTimePickerFormat.Time
        Me.dtpFrom1.Location = New System.Drawing.Point(240, 24)
        Me.dtpFrom1.Name = "dtpFrom1"
        Me.dtpFrom1.ShowUpDown = True
        Me.dtpFrom1.Size = New System.Drawing.Size(110, 21)
        Me.dtpFrom1.TabIndex = 1
        Me.dtpFrom1.Value = New Date(2005, 11, 11, 5, 0, 0, 0)
        '
        'lblFrom1
        '
        Me.lblFrom1.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblFrom1.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.lblFrom1.Location = New System.Drawing.Point(160, 34)
        Me.lblFrom1.Name = "lblFrom1"
        Me.lblFrom1.Size = New System.Drawing.Size(70, 17)
        Me.lblFrom1.TabIndex = 0
        Me.lblFrom1.Text = "Start Time:"
        Me.lblFrom1.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'lblTo1
        '
        Me.lblTo1.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblTo1.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.lblTo1.Location = New System.Drawing.Point(168, 70)
        Me.lblTo1.Name = "lblTo1"
        Me.lblTo1.Size = New System.Drawing.Size(64, 16)
        Me.lblTo1.TabIndex = 0
        Me.lblTo1.Text = "End Time:"
        Me.lblTo1.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'dtpTo1
        '
        Me.dtpTo1.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.dtpTo1.CustomFormat = ""
        Me.dtpTo1.Format = System.Windows.Forms.DateTimePickerFormat.Time
        Me.dtpTo1.Location = New System.Drawing.Point(240, 70)
        Me.dtpTo1.Name = "dtpTo1"
        Me.dtpTo1.ShowUpDown = True
        Me.dtpTo1.Size = New System.Drawing.Size(112, 21)
        Me.dtpTo1.TabIndex = 1
        Me.dtpTo1.Value = New Date(2005, 11, 11, 23, 0, 0, 0)
        '
        'MainMenuAutoLogOff
        '
        Me.MainMenuAutoLogOff.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mnuApplication, Me.mnuHelp})
        '
        'mnuApplication
        '
        Me.mnuApplication.Index = 0
        Me.mnuApplication.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mnuSave, Me.mnuToggleService, Me.MenuItem2, Me.mnuExit})
        Me.mnuApplication.Text = "Application"
        '
        'mnuSave
        '
        Me.mnuSave.Index = 0
        Me.mnuSave.Text = "Save Settings"
        '
        'mnuToggleService
        '
        Me.mnuToggleService.Index = 1
        Me.mnuToggleService.Text = "{Placeholder} AutologOff Service"
        '
        'MenuItem2
        '
        Me.MenuItem2.Index = 2
        Me.MenuItem2.Text = "-"
        '
        'mnuExit
        '
        Me.mnuExit.Index = 3
        Me.mnuExit.Text = "Exit"
        '
        'mnuHelp
        '
        Me.mnuHelp.Index = 1
        Me.mnuHelp.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mnuLicense, Me.mnuAbout})
        Me.mnuHelp.Text = "Help"
        '
        'mnuLicense
        '
        Me.mnuLicense.Index = 0
        Me.mnuLicense.Text = "License"
        '
        'mnuAbout
        '
        Me.mnuAbout.Index = 1
        Me.mnuAbout.Text = "About"
        '
        'btnApply
        '
        Me.btnApply.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnApply.Enabled = False
        Me.btnApply.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnApply.Location = New System.Drawing.Point(412, 292)
        Me.btnApply.Name = "btnApply"
        Me.btnApply.TabIndex = 10
        Me.btnApply.Text = "Save"
        '
        'GroupBox1
        '
        Me.GroupBox1.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GroupBox1.Controls.Add(Me.PictureBox1)
        Me.GroupBox1.Controls.Add(Me.checkedListBox1)
        Me.GroupBox1.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.GroupBox1.Location = New System.Drawing.Point(8, 24)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(560, 168)
        Me.GroupBox1.TabIndex = 11
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Please select the user accounts whose access you would like to restrict."
        '
        'PictureBox1
        '
        Me.PictureBox1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.PictureBox1.Image = CType(resources.GetObject("PictureBox1.Image"), System.Drawing.Image)
        Me.PictureBox1.Location = New System.Drawing.Point(8, 36)
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.Size = New System.Drawing.Size(184, 128)
        Me.PictureBox1.SizeMode = System.Windows.Forms.PictureBoxSizeMode.CenterImage
        Me.PictureBox1.TabIndex = 7
        Me.PictureBox1.TabStop = False
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.GroupBox2)
        Me.Panel1.Controls.Add(Me.Label2)
        Me.Panel1.Controls.Add(Me.Label1)
        Me.Panel1.Controls.Add(Me.GroupBox1)
        Me.Panel1.Controls.Add(Me.gpb1)
        Me.Panel1.Controls.Add(Me.btnApply)
        Me.Panel1.Controls.Add(Me.btnOk)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel1.Location = New System.Drawing.Point(0, 40)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(578, 323)
        Me.Panel1.TabIndex = 12
        '
        'GroupBox2
        '
        Me.GroupBox2.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.GroupBox2.Controls.Add(Me.Label3)
        Me.GroupBox2.Controls.Add(Me.btnControlService)
        Me.GroupBox2.Controls.Add(Me.PictureBox3)
        Me.GroupBox2.Controls.Add(Me.lblStatus)
        Me.GroupBox2.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.GroupBox2.Location = New System.Drawing.Point(8, 192)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(192, 120)
        Me.GroupBox2.TabIndex = 17
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "Service Status"
        '
        'Label3
        '
        Me.Label3.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.Label3.Location = New System.Drawing.Point(88, 52)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(48, 16)
        Me.Label3.TabIndex = 19
        Me.Label3.Text = "Control:"
        Me.Label3.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'btnControlService
        '
        Me.btnControlService.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnControlService.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.btnControlService.Location = New System.Drawing.Point(144, 45)
        Me.btnControlService.Name = "btnControlService"
        Me.btnControlService.Size = New System.Drawing.Size(38, 38)
        Me.btnControlService.TabIndex = 18
        '
        'PictureBox3
        '
        Me.PictureBox3.Location = New System.Drawing.Point(16, 26)
        Me.PictureBox3.Name = "PictureBox3"
        Me.PictureBox3.Size = New System.Drawing.Size(64, 64)
        Me.PictureBox3.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.PictureBox3.TabIndex = 17
        Me.PictureBox3.TabStop = False
        '
        'lblStatus
        '
        Me.lblStatus.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblStatus.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.lblStatus.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.lblStatus.Location = New System.Drawing.Point(8, 100)
        Me.lblStatus.Name = "lblStatus"
        Me.lblStatus.Size = New System.Drawing.Size(180, 16)
        Me.lblStatus.TabIndex = 16
        Me.lblStatus.Text = "[Status]"
        Me.lblStatus.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'Label2
        '
        Me.Label2.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label2.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.Label2.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.Label2.Location = New System.Drawing.Point(152, 8)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(424, 16)
        Me.Label2.TabIndex = 15
        '
        'Label1
        '
        Me.Label1.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.Label1.Location = New System.Drawing.Point(8, 8)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(144, 16)
        Me.Label1.TabIndex = 14
        Me.Label1.Text = "Currently logged on as: "
        '
        'pnlInfo
        '
        Me.pnlInfo.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(231, Byte), Integer))
        Me.pnlInfo.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.pnlInfo.Controls.Add(Me.lblLicInvalid)
        Me.pnlInfo.Controls.Add(Me.PictureBox4)
        Me.pnlInfo.Dock = System.Windows.Forms.DockStyle.Top
        Me.pnlInfo.Location = New System.Drawing.Point(0, 0)
        Me.pnlInfo.Name = "pnlInfo"
        Me.pnlInfo.Size = New System.Drawing.Size(578, 40)
        Me.pnlInfo.TabIndex = 19
        Me.pnlInfo.Visible = False
        '
        'lblLicInvalid
        '
        Me.lblLicInvalid.ActiveLinkColor = System.Drawing.Color.Blue
        Me.lblLicInvalid.DisabledLinkColor = System.Drawing.Color.Blue
        Me.lblLicInvalid.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblLicInvalid.LinkArea = New System.Windows.Forms.LinkArea(0, 0)
        Me.lblLicInvalid.LinkBehavior = System.Windows.Forms.LinkBehavior.HoverUnderline
        Me.lblLicInvalid.Location = New System.Drawing.Point(32, 0)
        Me.lblLicInvalid.Name = "lblLicInvalid"
        Me.lblLicInvalid.Size = New System.Drawing.Size(542, 36)
        Me.lblLicInvalid.TabIndex = 2
        Me.lblLicInvalid.Text = "{Information goes here}"
        Me.lblLicInvalid.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lblLicInvalid.VisitedLinkColor = System.Drawing.Color.Blue
        '
        'PictureBox4
        '
        Me.PictureBox4.Dock = System.Windows.Forms.DockStyle.Left
        Me.PictureBox4.Image = CType(resources.GetObject("PictureBox4.Image"), System.Drawing.Image)
        Me.PictureBox4.Location = New System.Drawing.Point(0, 0)
        Me.PictureBox4.Name = "PictureBox4"
        Me.PictureBox4.Size = New System.Drawing.Size(32, 36)
        Me.PictureBox4.SizeMode = System.Windows.Forms.PictureBoxSizeMode.CenterImage
        Me.PictureBox4.TabIndex = 0
        Me.PictureBox4.TabStop = False
        '
        'FrmMain
        '
        Me.AcceptButton = Me.btnOk
        Me.AutoScaleBaseSize = New System.Drawing.Size(6, 14)
        Me.CancelButton = Me.btnOk
        Me.ClientSize = New System.Drawing.Size(578, 363)
        Me.Controls.Add(Me.Panel1)
        Me.Controls.Add(Me.pnlInfo)
        Me.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.Menu = Me.MainMenuAutoLogOff
        Me.MinimizeBox = False
        Me.Name = "FrmMain"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "ClockLock Settings"
        Me.gpb1.ResumeLayout(False)
        Me.GroupBox1.ResumeLayout(False)
        Me.Panel1.ResumeLayout(False)
        Me.GroupBox2.ResumeLayout(False)
        Me.pnlInfo.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents checkedListBox1 As System.Windows.Forms.CheckedListBox
    Friend WithEvents btnOk As System.Windows.Forms.Button
    Friend WithEvents gpb1 As System.Windows.Forms.GroupBox
    Friend WithEvents dtpFrom1 As System.Windows.Forms.DateTimePicker
    Friend WithEvents lblFrom1 As System.Windows.Forms.Label
    Friend WithEvents lblTo1 As System.Windows.Forms.Label
    Friend WithEvents dtpTo1 As System.Windows.Forms.DateTimePicker
    Friend WithEvents MainMenuAutoLogOff As System.Windows.Forms.MainMenu
    Friend WithEvents mnuExit As System.Windows.Forms.MenuItem
    Friend WithEvents mnuApplication As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem2 As System.Windows.Forms.MenuItem
    Friend WithEvents btnApply As System.Windows.Forms.Button
    Friend WithEvents mnuSave As System.Windows.Forms.MenuItem
    Friend WithEvents mnuHelp As System.Windows.Forms.MenuItem
    Friend WithEvents mnuLicense As System.Windows.Forms.MenuItem
    Friend WithEvents mnuAbout As System.Windows.Forms.MenuItem
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents lblStatus As System.Windows.Forms.Label
    Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox
    Friend WithEvents PictureBox2 As System.Windows.Forms.PictureBox
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents PictureBox3 As System.Windows.Forms.PictureBox
    Friend WithEvents PictureBox4 As System.Windows.Forms.PictureBox
    Friend WithEvents pnlInfo As System.Windows.Forms.Panel
    Friend WithEvents lblLicInvalid As System.Windows.Forms.LinkLabel
    Friend WithEvents btnControlService As System.Windows.Forms.Button
    Friend WithEvents mnuToggleService As System.Windows.Forms.MenuItem
    Friend WithEvents Label3 As System.Windows.Forms.Label

End Class
