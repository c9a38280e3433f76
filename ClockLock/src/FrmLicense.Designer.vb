Partial Class FrmLicense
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
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(FrmLicense))
        Me.Label1 = New System.Windows.Forms.Label
        Me.lblExpirationDate = New System.Windows.Forms.Label
        Me.pbLicense = New System.Windows.Forms.ProgressBar
        Me.lblKeyInfo = New System.Windows.Forms.Label
        Me.btnContinue = New System.Windows.Forms.Button
        Me.btnChangeKey = New System.Windows.Forms.Button
        Me.grpCheck = New System.Windows.Forms.GroupBox
        Me.btnCancelChange = New System.Windows.Forms.Button
        Me.btnSave = New System.Windows.Forms.Button
        Me.lblInfo = New System.Windows.Forms.Label
        Me.txtNewKey = New System.Windows.Forms.TextBox
        Me.lblKey2 = New System.Windows.Forms.Label
        Me.GroupBoxCurrentLicense = New System.Windows.Forms.GroupBox
        Me.PictureBox1 = New System.Windows.Forms.PictureBox
        Me.grpCheck.SuspendLayout()
        Me.GroupBoxCurrentLicense.SuspendLayout()
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.Label1.Location = New System.Drawing.Point(13, 22)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(94, 15)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "Expiration Date:"
        '
        'lblExpirationDate
        '
        Me.lblExpirationDate.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.lblExpirationDate.Location = New System.Drawing.Point(107, 22)
        Me.lblExpirationDate.Name = "lblExpirationDate"
        Me.lblExpirationDate.Size = New System.Drawing.Size(153, 15)
        Me.lblExpirationDate.TabIndex = 1
        Me.lblExpirationDate.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'pbLicense
        '
        Me.pbLicense.Location = New System.Drawing.Point(13, 37)
        Me.pbLicense.Maximum = 30
        Me.pbLicense.Name = "pbLicense"
        Me.pbLicense.Size = New System.Drawing.Size(254, 21)
        Me.pbLicense.Step = 1
        Me.pbLicense.TabIndex = 4
        '
        'lblKeyInfo
        '
        Me.lblKeyInfo.Location = New System.Drawing.Point(13, 67)
        Me.lblKeyInfo.Name = "lblKeyInfo"
        Me.lblKeyInfo.Size = New System.Drawing.Size(227, 15)
        Me.lblKeyInfo.TabIndex = 5
        Me.lblKeyInfo.Text = "30 day to trial"
        '
        'btnContinue
        '
        Me.btnContinue.Anchor = (System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right)
        Me.btnContinue.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnContinue.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnContinue.Location = New System.Drawing.Point(284, 15)
        Me.btnContinue.Name = "btnContinue"
        Me.btnContinue.TabIndex = 6
        Me.btnContinue.Text = "Close"
        '
        'btnChangeKey
        '
        Me.btnChangeKey.Anchor = (System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right)
        Me.btnChangeKey.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnChangeKey.Location = New System.Drawing.Point(284, 74)
        Me.btnChangeKey.Name = "btnChangeKey"
        Me.btnChangeKey.TabIndex = 7
        Me.btnChangeKey.Text = "Change"
        '
        'grpCheck
        '
        Me.grpCheck.Anchor = (System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right)
        Me.grpCheck.Controls.Add(Me.btnCancelChange)
        Me.grpCheck.Controls.Add(Me.btnSave)
        Me.grpCheck.Controls.Add(Me.lblInfo)
        Me.grpCheck.Controls.Add(Me.txtNewKey)
        Me.grpCheck.Controls.Add(Me.lblKey2)
        Me.grpCheck.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.grpCheck.Location = New System.Drawing.Point(119, 119)
        Me.grpCheck.Name = "grpCheck"
        Me.grpCheck.Size = New System.Drawing.Size(366, 82)
        Me.grpCheck.TabIndex = 9
        Me.grpCheck.TabStop = False
        Me.grpCheck.Text = "Change License Key"
        Me.grpCheck.Visible = False
        '
        'btnCancelChange
        '
        Me.btnCancelChange.Anchor = (System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right)
        Me.btnCancelChange.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnCancelChange.Location = New System.Drawing.Point(284, 47)
        Me.btnCancelChange.Name = "btnCancelChange"
        Me.btnCancelChange.TabIndex = 12
        Me.btnCancelChange.Text = "Cancel"
        '
        'btnSave
        '
        Me.btnSave.Anchor = (System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right)
        Me.btnSave.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnSave.Location = New System.Drawing.Point(284, 17)
        Me.btnSave.Name = "btnSave"
        Me.btnSave.TabIndex = 11
        Me.btnSave.Text = "Update"
        '
        'lblInfo
        '
        Me.lblInfo.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.lblInfo.ForeColor = System.Drawing.Color.Red
        Me.lblInfo.Location = New System.Drawing.Point(13, 52)
        Me.lblInfo.Name = "lblInfo"
        Me.lblInfo.Size = New System.Drawing.Size(254, 16)
        Me.lblInfo.TabIndex = 9
        Me.lblInfo.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'txtNewKey
        '
        Me.txtNewKey.Location = New System.Drawing.Point(33, 30)
        Me.txtNewKey.MaxLength = 29
        Me.txtNewKey.Name = "txtNewKey"
        Me.txtNewKey.Size = New System.Drawing.Size(234, 20)
        Me.txtNewKey.TabIndex = 7
        Me.txtNewKey.Text = ""
        '
        'lblKey2
        '
        Me.lblKey2.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.lblKey2.Location = New System.Drawing.Point(8, 30)
        Me.lblKey2.Name = "lblKey2"
        Me.lblKey2.Size = New System.Drawing.Size(25, 15)
        Me.lblKey2.TabIndex = 8
        Me.lblKey2.Text = "Key:"
        '
        'GroupBoxCurrentLicense
        '
        Me.GroupBoxCurrentLicense.Anchor = (System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right)
        Me.GroupBoxCurrentLicense.Controls.Add(Me.pbLicense)
        Me.GroupBoxCurrentLicense.Controls.Add(Me.lblExpirationDate)
        Me.GroupBoxCurrentLicense.Controls.Add(Me.Label1)
        Me.GroupBoxCurrentLicense.Controls.Add(Me.btnChangeKey)
        Me.GroupBoxCurrentLicense.Controls.Add(Me.lblKeyInfo)
        Me.GroupBoxCurrentLicense.Controls.Add(Me.btnContinue)
        Me.GroupBoxCurrentLicense.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.GroupBoxCurrentLicense.Location = New System.Drawing.Point(119, 7)
        Me.GroupBoxCurrentLicense.Name = "GroupBoxCurrentLicense"
        Me.GroupBoxCurrentLicense.Size = New System.Drawing.Size(366, 104)
        Me.GroupBoxCurrentLicense.TabIndex = 10
        Me.GroupBoxCurrentLicense.TabStop = False
        Me.GroupBoxCurrentLicense.Text = "License"
        '
        'PictureBox1
        '
        Me.PictureBox1.Anchor = (System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left)
        Me.PictureBox1.Image = CType(resources.GetObject("PictureBox1.Image"), System.Drawing.Image)
        Me.PictureBox1.Location = New System.Drawing.Point(8, 11)
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.Size = New System.Drawing.Size(103, 97)
        Me.PictureBox1.SizeMode = System.Windows.Forms.PictureBoxSizeMode.CenterImage
        Me.PictureBox1.TabIndex = 11
        Me.PictureBox1.TabStop = False
        '
        'FrmLicense
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.CancelButton = Me.btnContinue
        Me.ClientSize = New System.Drawing.Size(494, 117)
        Me.Controls.Add(Me.PictureBox1)
        Me.Controls.Add(Me.grpCheck)
        Me.Controls.Add(Me.GroupBoxCurrentLicense)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FrmLicense"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "License"
        Me.grpCheck.ResumeLayout(False)
        Me.GroupBoxCurrentLicense.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents btnContinue As System.Windows.Forms.Button
    Friend WithEvents btnChangeKey As System.Windows.Forms.Button
    Friend WithEvents grpCheck As System.Windows.Forms.GroupBox
    Friend WithEvents lblInfo As System.Windows.Forms.Label
    Friend WithEvents lblKey2 As System.Windows.Forms.Label
    Friend WithEvents btnSave As System.Windows.Forms.Button
    Friend WithEvents GroupBoxCurrentLicense As System.Windows.Forms.GroupBox
    Friend WithEvents btnCancelChange As System.Windows.Forms.Button
    Friend WithEvents lblExpirationDate As System.Windows.Forms.Label
    Friend WithEvents lblKeyInfo As System.Windows.Forms.Label
    Friend WithEvents pbLicense As System.Windows.Forms.ProgressBar
    Friend WithEvents txtNewKey As System.Windows.Forms.TextBox
    Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox

End Class
