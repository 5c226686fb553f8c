<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmLic
	Inherits System.Windows.Forms.Form
#Region "Windows Form Designer generated code "
	<System.Diagnostics.DebuggerNonUserCode()> Public Sub New()
		MyBase.New()
		'This call is required by the Windows Form Designer.
		InitializeComponent()
	End Sub
	'Form overrides dispose to clean up the component list.
	<System.Diagnostics.DebuggerNonUserCode()> Protected Overloads Overrides Sub Dispose(ByVal Disposing As Boolean)
		If Disposing Then
			If Not components Is Nothing Then
				components.Dispose()
			End If
		End If
		MyBase.Dispose(Disposing)
	End Sub
	'Required by the Windows Form Designer
	Private components As System.ComponentModel.IContainer
	Public ToolTip1 As System.Windows.Forms.ToolTip
	Public WithEvents cmdContinue As System.Windows.Forms.Button
	Public WithEvents _lblFeature_4 As System.Windows.Forms.Label
	Public WithEvents _lblFeature_3 As System.Windows.Forms.Label
	Public WithEvents _lblFeature_2 As System.Windows.Forms.Label
	Public WithEvents _lblFeature_1 As System.Windows.Forms.Label
	Public WithEvents _lblFeature_0 As System.Windows.Forms.Label
	Public WithEvents lblTerminalServices As System.Windows.Forms.Label
	Public WithEvents lblMessage As System.Windows.Forms.Label
	Public WithEvents mnuUnlockApp As System.Windows.Forms.ToolStripMenuItem
	Public WithEvents mnuExit As System.Windows.Forms.ToolStripMenuItem
	Public WithEvents mnuFile As System.Windows.Forms.ToolStripMenuItem
	Public WithEvents LicenceConfiguration As System.Windows.Forms.ToolStripMenuItem
	Public WithEvents mnuAbout As System.Windows.Forms.ToolStripMenuItem
	Public WithEvents mnuHelp As System.Windows.Forms.ToolStripMenuItem
	Public WithEvents mnuLicenseLocation As System.Windows.Forms.ToolStripMenuItem
	Public WithEvents MainMenu1 As System.Windows.Forms.MenuStrip
	'Required by the Windows Form Designer
	'It can be modified using the Windows Form Designer.
	'Do not modify it using the code editor.
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
		Me.components = New System.ComponentModel.Container()
		Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmLic))
		Me.ToolTip1 = New System.Windows.Forms.ToolTip(components)
		Me.cmdContinue = New System.Windows.Forms.Button()
		Me._lblFeature_4 = New System.Windows.Forms.Label()
		Me._lblFeature_3 = New System.Windows.Forms.Label()
		Me._lblFeature_2 = New System.Windows.Forms.Label()
		Me._lblFeature_1 = New System.Windows.Forms.Label()
		Me._lblFeature_0 = New System.Windows.Forms.Label()
		Me.lblTerminalServices = New System.Windows.Forms.Label()
		Me.lblMessage = New System.Windows.Forms.Label()
		Me.MainMenu1 = New System.Windows.Forms.MenuStrip()
		Me.mnuFile = New System.Windows.Forms.ToolStripMenuItem()
		Me.mnuUnlockApp = New System.Windows.Forms.ToolStripMenuItem()
		Me.mnuExit = New System.Windows.Forms.ToolStripMenuItem()
		Me.LicenceConfiguration = New System.Windows.Forms.ToolStripMenuItem()
		Me.mnuHelp = New System.Windows.Forms.ToolStripMenuItem()
		Me.mnuAbout = New System.Windows.Forms.ToolStripMenuItem()
		Me.mnuLicenseLocation = New System.Windows.Forms.ToolStripMenuItem()
		Me.Panel1 = New System.Windows.Forms.Panel()
		Me.picIcon = New System.Windows.Forms.PictureBox()
		Me.Panel3 = New System.Windows.Forms.Panel()
		Me.picClose = New System.Windows.Forms.PictureBox()
		Me.lblTitle = New System.Windows.Forms.Label()
		Me.Panel2 = New System.Windows.Forms.Panel()
		Me.lblLicenceConfiguration = New System.Windows.Forms.Label()
		Me.Panel4 = New System.Windows.Forms.Panel()
		Me.lblExpiryDate = New System.Windows.Forms.Label()
		Me.lblExpiryDatePrompt = New System.Windows.Forms.Label()
		Me.MainMenu1.SuspendLayout()
		Me.Panel1.SuspendLayout()
		CType(Me.picIcon, System.ComponentModel.ISupportInitialize).BeginInit()
		Me.Panel3.SuspendLayout()
		CType(Me.picClose, System.ComponentModel.ISupportInitialize).BeginInit()
		Me.Panel2.SuspendLayout()
		Me.Panel4.SuspendLayout()
		Me.SuspendLayout()
		'
		'cmdContinue
		'
		Me.cmdContinue.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.cmdContinue.BackColor = System.Drawing.SystemColors.ButtonHighlight
		Me.cmdContinue.Cursor = System.Windows.Forms.Cursors.Default
		Me.cmdContinue.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.cmdContinue.ForeColor = System.Drawing.SystemColors.ControlText
		Me.cmdContinue.Location = New System.Drawing.Point(453, 3)
		Me.cmdContinue.Name = "cmdContinue"
		Me.cmdContinue.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.cmdContinue.Size = New System.Drawing.Size(82, 27)
		Me.cmdContinue.TabIndex = 3
		Me.cmdContinue.Text = "Continue.."
		Me.cmdContinue.UseVisualStyleBackColor = False
		Me.cmdContinue.Visible = False
		'
		'_lblFeature_4
		'
		Me._lblFeature_4.BackColor = System.Drawing.Color.Transparent
		Me._lblFeature_4.Cursor = System.Windows.Forms.Cursors.Default
		Me._lblFeature_4.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me._lblFeature_4.ForeColor = System.Drawing.SystemColors.ControlText
		Me._lblFeature_4.Location = New System.Drawing.Point(240, 312)
		Me._lblFeature_4.Name = "_lblFeature_4"
		Me._lblFeature_4.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me._lblFeature_4.Size = New System.Drawing.Size(177, 17)
		Me._lblFeature_4.TabIndex = 9
		'
		'_lblFeature_3
		'
		Me._lblFeature_3.BackColor = System.Drawing.Color.Transparent
		Me._lblFeature_3.Cursor = System.Windows.Forms.Cursors.Default
		Me._lblFeature_3.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me._lblFeature_3.ForeColor = System.Drawing.SystemColors.ControlText
		Me._lblFeature_3.Location = New System.Drawing.Point(240, 288)
		Me._lblFeature_3.Name = "_lblFeature_3"
		Me._lblFeature_3.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me._lblFeature_3.Size = New System.Drawing.Size(177, 17)
		Me._lblFeature_3.TabIndex = 8
		'
		'_lblFeature_2
		'
		Me._lblFeature_2.BackColor = System.Drawing.Color.Transparent
		Me._lblFeature_2.Cursor = System.Windows.Forms.Cursors.Default
		Me._lblFeature_2.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me._lblFeature_2.ForeColor = System.Drawing.SystemColors.ControlText
		Me._lblFeature_2.Location = New System.Drawing.Point(16, 327)
		Me._lblFeature_2.Name = "_lblFeature_2"
		Me._lblFeature_2.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me._lblFeature_2.Size = New System.Drawing.Size(177, 17)
		Me._lblFeature_2.TabIndex = 7
		'
		'_lblFeature_1
		'
		Me._lblFeature_1.BackColor = System.Drawing.Color.Transparent
		Me._lblFeature_1.Cursor = System.Windows.Forms.Cursors.Default
		Me._lblFeature_1.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me._lblFeature_1.ForeColor = System.Drawing.SystemColors.ControlText
		Me._lblFeature_1.Location = New System.Drawing.Point(16, 304)
		Me._lblFeature_1.Name = "_lblFeature_1"
		Me._lblFeature_1.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me._lblFeature_1.Size = New System.Drawing.Size(177, 17)
		Me._lblFeature_1.TabIndex = 6
		'
		'_lblFeature_0
		'
		Me._lblFeature_0.BackColor = System.Drawing.Color.Transparent
		Me._lblFeature_0.Cursor = System.Windows.Forms.Cursors.Default
		Me._lblFeature_0.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me._lblFeature_0.ForeColor = System.Drawing.SystemColors.ControlText
		Me._lblFeature_0.Location = New System.Drawing.Point(16, 280)
		Me._lblFeature_0.Name = "_lblFeature_0"
		Me._lblFeature_0.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me._lblFeature_0.Size = New System.Drawing.Size(177, 17)
		Me._lblFeature_0.TabIndex = 5
		'
		'lblTerminalServices
		'
		Me.lblTerminalServices.BackColor = System.Drawing.Color.Transparent
		Me.lblTerminalServices.Cursor = System.Windows.Forms.Cursors.Default
		Me.lblTerminalServices.Font = New System.Drawing.Font("Tahoma", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.lblTerminalServices.ForeColor = System.Drawing.SystemColors.ControlText
		Me.lblTerminalServices.Location = New System.Drawing.Point(15, 218)
		Me.lblTerminalServices.Name = "lblTerminalServices"
		Me.lblTerminalServices.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.lblTerminalServices.Size = New System.Drawing.Size(520, 30)
		Me.lblTerminalServices.TabIndex = 4
		'
		'lblMessage
		'
		Me.lblMessage.BackColor = System.Drawing.Color.Transparent
		Me.lblMessage.Cursor = System.Windows.Forms.Cursors.Default
		Me.lblMessage.Font = New System.Drawing.Font("Tahoma", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.lblMessage.ForeColor = System.Drawing.SystemColors.ControlText
		Me.lblMessage.Location = New System.Drawing.Point(13, 66)
		Me.lblMessage.Name = "lblMessage"
		Me.lblMessage.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.lblMessage.Size = New System.Drawing.Size(506, 91)
		Me.lblMessage.TabIndex = 0
		Me.lblMessage.Text = "Excelerator Licensing Form "
		'
		'MainMenu1
		'
		Me.MainMenu1.BackColor = System.Drawing.Color.Transparent
		Me.MainMenu1.Dock = System.Windows.Forms.DockStyle.None
		Me.MainMenu1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuFile, Me.LicenceConfiguration, Me.mnuHelp})
		Me.MainMenu1.Location = New System.Drawing.Point(17, 2)
		Me.MainMenu1.Name = "MainMenu1"
		Me.MainMenu1.Size = New System.Drawing.Size(204, 24)
		Me.MainMenu1.TabIndex = 10
		'
		'mnuFile
		'
		Me.mnuFile.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuUnlockApp, Me.mnuExit})
		Me.mnuFile.Name = "mnuFile"
		Me.mnuFile.Size = New System.Drawing.Size(59, 20)
		Me.mnuFile.Text = "&Licence"
		'
		'mnuUnlockApp
		'
		Me.mnuUnlockApp.Name = "mnuUnlockApp"
		Me.mnuUnlockApp.Size = New System.Drawing.Size(189, 22)
		Me.mnuUnlockApp.Text = "Enter &Activation Code"
		'
		'mnuExit
		'
		Me.mnuExit.Name = "mnuExit"
		Me.mnuExit.Size = New System.Drawing.Size(189, 22)
		Me.mnuExit.Text = "E&xit"
		'
		'LicenceConfiguration
		'
		Me.LicenceConfiguration.Name = "LicenceConfiguration"
		Me.LicenceConfiguration.Size = New System.Drawing.Size(93, 20)
		Me.LicenceConfiguration.Text = "&Configuration"
		'
		'mnuHelp
		'
		Me.mnuHelp.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuAbout})
		Me.mnuHelp.Name = "mnuHelp"
		Me.mnuHelp.Size = New System.Drawing.Size(44, 20)
		Me.mnuHelp.Text = "&Help"
		'
		'mnuAbout
		'
		Me.mnuAbout.Name = "mnuAbout"
		Me.mnuAbout.Size = New System.Drawing.Size(107, 22)
		Me.mnuAbout.Text = "&About"
		'
		'mnuLicenseLocation
		'
		Me.mnuLicenseLocation.Name = "mnuLicenseLocation"
		Me.mnuLicenseLocation.Size = New System.Drawing.Size(108, 20)
		Me.mnuLicenseLocation.Text = "Licence &Location"
		'
		'Panel1
		'
		Me.Panel1.Controls.Add(Me.picIcon)
		Me.Panel1.Controls.Add(Me.Panel3)
		Me.Panel1.Controls.Add(Me.lblTitle)
		Me.Panel1.Dock = System.Windows.Forms.DockStyle.Top
		Me.Panel1.Location = New System.Drawing.Point(0, 0)
		Me.Panel1.Name = "Panel1"
		Me.Panel1.Size = New System.Drawing.Size(549, 30)
		Me.Panel1.TabIndex = 21
		'
		'picIcon
		'
		Me.picIcon.BackColor = System.Drawing.Color.Transparent
		Me.picIcon.Location = New System.Drawing.Point(7, 5)
		Me.picIcon.Name = "picIcon"
		Me.picIcon.Size = New System.Drawing.Size(20, 20)
		Me.picIcon.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
		Me.picIcon.TabIndex = 12
		Me.picIcon.TabStop = False
		'
		'Panel3
		'
		Me.Panel3.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.Panel3.BackColor = System.Drawing.Color.Transparent
		Me.Panel3.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Center
		Me.Panel3.Controls.Add(Me.picClose)
		Me.Panel3.Location = New System.Drawing.Point(506, -2)
		Me.Panel3.Name = "Panel3"
		Me.Panel3.Size = New System.Drawing.Size(33, 23)
		Me.Panel3.TabIndex = 0
		'
		'picClose
		'
		Me.picClose.BackColor = System.Drawing.Color.Transparent
		Me.picClose.Image = My.Resources.Resources.action_delete
		Me.picClose.ImageLocation = ""
		Me.picClose.Location = New System.Drawing.Point(9, 3)
		Me.picClose.Name = "picClose"
		Me.picClose.Size = New System.Drawing.Size(20, 17)
		Me.picClose.TabIndex = 10
		Me.picClose.TabStop = False
		'
		'lblTitle
		'
		Me.lblTitle.AutoSize = True
		Me.lblTitle.BackColor = System.Drawing.Color.Transparent
		Me.lblTitle.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.lblTitle.Location = New System.Drawing.Point(33, 8)
		Me.lblTitle.Name = "lblTitle"
		Me.lblTitle.Size = New System.Drawing.Size(149, 15)
		Me.lblTitle.TabIndex = 9
		Me.lblTitle.Text = "PRILELIA License Validation"
		'
		'Panel2
		'
		Me.Panel2.BackColor = System.Drawing.Color.White
		Me.Panel2.Controls.Add(Me.lblLicenceConfiguration)
		Me.Panel2.Controls.Add(Me.cmdContinue)
		Me.Panel2.Dock = System.Windows.Forms.DockStyle.Bottom
		Me.Panel2.Location = New System.Drawing.Point(0, 244)
		Me.Panel2.Name = "Panel2"
		Me.Panel2.Size = New System.Drawing.Size(549, 33)
		Me.Panel2.TabIndex = 22
		'
		'lblLicenceConfiguration
		'
		Me.lblLicenceConfiguration.AutoSize = True
		Me.lblLicenceConfiguration.Location = New System.Drawing.Point(13, 10)
		Me.lblLicenceConfiguration.Name = "lblLicenceConfiguration"
		Me.lblLicenceConfiguration.Size = New System.Drawing.Size(38, 13)
		Me.lblLicenceConfiguration.TabIndex = 4
		Me.lblLicenceConfiguration.Text = "Label1"
		'
		'Panel4
		'
		Me.Panel4.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.Panel4.Controls.Add(Me.MainMenu1)
		Me.Panel4.Location = New System.Drawing.Point(2, 30)
		Me.Panel4.Name = "Panel4"
		Me.Panel4.Size = New System.Drawing.Size(545, 28)
		Me.Panel4.TabIndex = 23
		'
		'lblExpiryDate
		'
		Me.lblExpiryDate.AutoSize = True
		Me.lblExpiryDate.BackColor = System.Drawing.Color.White
		Me.lblExpiryDate.Cursor = System.Windows.Forms.Cursors.Default
		Me.lblExpiryDate.Font = New System.Drawing.Font("Tahoma", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.lblExpiryDate.ForeColor = System.Drawing.SystemColors.ControlText
		Me.lblExpiryDate.Location = New System.Drawing.Point(122, 178)
		Me.lblExpiryDate.Name = "lblExpiryDate"
		Me.lblExpiryDate.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.lblExpiryDate.Size = New System.Drawing.Size(96, 19)
		Me.lblExpiryDate.TabIndex = 25
		Me.lblExpiryDate.Text = "Expiry Date:"
		'
		'lblExpiryDatePrompt
		'
		Me.lblExpiryDatePrompt.BackColor = System.Drawing.Color.White
		Me.lblExpiryDatePrompt.Cursor = System.Windows.Forms.Cursors.Default
		Me.lblExpiryDatePrompt.Font = New System.Drawing.Font("Tahoma", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.lblExpiryDatePrompt.ForeColor = System.Drawing.SystemColors.ControlText
		Me.lblExpiryDatePrompt.Location = New System.Drawing.Point(12, 175)
		Me.lblExpiryDatePrompt.Name = "lblExpiryDatePrompt"
		Me.lblExpiryDatePrompt.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.lblExpiryDatePrompt.Size = New System.Drawing.Size(104, 25)
		Me.lblExpiryDatePrompt.TabIndex = 24
		Me.lblExpiryDatePrompt.Text = "Expiry Date:"
		'
		'frmLic
		'
		Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
		Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
		Me.BackColor = System.Drawing.Color.White
		Me.ClientSize = New System.Drawing.Size(549, 277)
		Me.ControlBox = False
		Me.Controls.Add(Me.lblExpiryDate)
		Me.Controls.Add(Me.lblExpiryDatePrompt)
		Me.Controls.Add(Me.Panel4)
		Me.Controls.Add(Me.Panel2)
		Me.Controls.Add(Me.Panel1)
		Me.Controls.Add(Me._lblFeature_4)
		Me.Controls.Add(Me._lblFeature_3)
		Me.Controls.Add(Me._lblFeature_2)
		Me.Controls.Add(Me._lblFeature_1)
		Me.Controls.Add(Me._lblFeature_0)
		Me.Controls.Add(Me.lblTerminalServices)
		Me.Controls.Add(Me.lblMessage)
		Me.Cursor = System.Windows.Forms.Cursors.Default
		Me.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
		Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
		Me.Location = New System.Drawing.Point(187, 255)
		Me.MaximizeBox = False
		Me.MinimizeBox = False
		Me.Name = "frmLic"
		Me.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.ShowInTaskbar = False
		Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
		Me.MainMenu1.ResumeLayout(False)
		Me.MainMenu1.PerformLayout()
		Me.Panel1.ResumeLayout(False)
		Me.Panel1.PerformLayout()
		CType(Me.picIcon, System.ComponentModel.ISupportInitialize).EndInit()
		Me.Panel3.ResumeLayout(False)
		CType(Me.picClose, System.ComponentModel.ISupportInitialize).EndInit()
		Me.Panel2.ResumeLayout(False)
		Me.Panel2.PerformLayout()
		Me.Panel4.ResumeLayout(False)
		Me.Panel4.PerformLayout()
		Me.ResumeLayout(False)
		Me.PerformLayout()

	End Sub
	Friend WithEvents Panel1 As System.Windows.Forms.Panel
	Friend WithEvents Panel3 As System.Windows.Forms.Panel
	Friend WithEvents picClose As System.Windows.Forms.PictureBox
	Friend WithEvents lblTitle As System.Windows.Forms.Label
	Friend WithEvents Panel2 As System.Windows.Forms.Panel
	Friend WithEvents Panel4 As System.Windows.Forms.Panel
	Friend WithEvents picIcon As System.Windows.Forms.PictureBox
	Public WithEvents lblExpiryDate As System.Windows.Forms.Label
	Public WithEvents lblExpiryDatePrompt As System.Windows.Forms.Label
	Friend WithEvents lblLicenceConfiguration As System.Windows.Forms.Label
#End Region
End Class
