Namespace Prilelia.Excelerator.Forms
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class UserPrompt
	Inherits System.Windows.Forms.Form
#Region "Windows Form Designer generated code "
	Public Sub New()
		MyBase.New()
		If m_vb6FormDefInstance Is Nothing Then
			If m_InitializingDefInstance Then
				m_vb6FormDefInstance = Me
			Else
				Try
					'For the start-up form, the first instance created is the default instance.
					If System.Reflection.Assembly.GetExecutingAssembly.EntryPoint.DeclaringType Is Me.GetType Then
						m_vb6FormDefInstance = Me
					End If
				Catch
				End Try
			End If
		End If
		'This call is required by the Windows Form Designer.
		isInitializingComponent = True
		InitializeComponent()
		isInitializingComponent = False
		Form_Initialize()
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
	Public ToolTipMain As System.Windows.Forms.ToolTip
	'NOTE: The following procedure is required by the Windows Form Designer
	'It can be modified using the Windows Form Designer.
	'Do not modify it using the code editor.
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
		Me.components = New System.ComponentModel.Container()
		Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(UserPrompt))
		Me.ToolTipMain = New System.Windows.Forms.ToolTip(components)
		Me.pnlMessage = New System.Windows.Forms.Panel()
		Me.lblMessage = New System.Windows.Forms.Label()
		Me.pnlButton = New System.Windows.Forms.Panel()
		Me.chkDontShowAgain = New System.Windows.Forms.CheckBox()
		Me.cmdOK = New System.Windows.Forms.Button()
		Me.cmdCancel = New System.Windows.Forms.Button()
		Me.cmdYesAllCancel = New System.Windows.Forms.Button()
		Me.cmdYesAll = New System.Windows.Forms.Button()
		Me.cmdYes = New System.Windows.Forms.Button()
		Me.pnlMessage.SuspendLayout()
		Me.pnlButton.SuspendLayout()
		Me.SuspendLayout()
		'
		'pnlMessage
		'
		Me.pnlMessage.Controls.Add(Me.lblMessage)
		Me.pnlMessage.Location = New System.Drawing.Point(0, 1)
		Me.pnlMessage.Name = "pnlMessage"
		Me.pnlMessage.Size = New System.Drawing.Size(413, 91)
		Me.pnlMessage.TabIndex = 0
		'
		'lblMessage
		'
		Me.lblMessage.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
					Or System.Windows.Forms.AnchorStyles.Left) _
					Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.lblMessage.AutoSize = True
		Me.lblMessage.Font = New System.Drawing.Font("Tahoma", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.lblMessage.Location = New System.Drawing.Point(3, 32)
		Me.lblMessage.Name = "lblMessage"
		Me.lblMessage.Size = New System.Drawing.Size(49, 18)
		Me.lblMessage.TabIndex = 5
		Me.lblMessage.Text = "Label1"
		Me.lblMessage.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
		'
		'pnlButton
		'
		Me.pnlButton.BackColor = System.Drawing.SystemColors.ButtonFace
		Me.pnlButton.Controls.Add(Me.chkDontShowAgain)
		Me.pnlButton.Controls.Add(Me.cmdOK)
		Me.pnlButton.Controls.Add(Me.cmdCancel)
		Me.pnlButton.Controls.Add(Me.cmdYesAllCancel)
		Me.pnlButton.Controls.Add(Me.cmdYesAll)
		Me.pnlButton.Controls.Add(Me.cmdYes)
		Me.pnlButton.Location = New System.Drawing.Point(416, 1)
		Me.pnlButton.Name = "pnlButton"
		Me.pnlButton.Size = New System.Drawing.Size(227, 92)
		Me.pnlButton.TabIndex = 6
		'
		'chkDontShowAgain
		'
		Me.chkDontShowAgain.BackColor = System.Drawing.SystemColors.ButtonFace
		Me.chkDontShowAgain.Cursor = System.Windows.Forms.Cursors.Default
		Me.chkDontShowAgain.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.chkDontShowAgain.ForeColor = System.Drawing.SystemColors.ControlText
		Me.chkDontShowAgain.Location = New System.Drawing.Point(27, 70)
		Me.chkDontShowAgain.Name = "chkDontShowAgain"
		Me.chkDontShowAgain.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.chkDontShowAgain.Size = New System.Drawing.Size(193, 17)
		Me.chkDontShowAgain.TabIndex = 14
		Me.chkDontShowAgain.Text = "Don't Show This Message Again"
		Me.chkDontShowAgain.TextAlign = System.Drawing.ContentAlignment.BottomRight
		Me.chkDontShowAgain.UseVisualStyleBackColor = False
		'
		'cmdOK
		'
		Me.cmdOK.BackColor = System.Drawing.SystemColors.Control
		Me.cmdOK.Cursor = System.Windows.Forms.Cursors.Default
		Me.cmdOK.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.cmdOK.ForeColor = System.Drawing.SystemColors.ControlText
		Me.cmdOK.Image = CType(resources.GetObject("cmdOK.Image"), System.Drawing.Image)
		Me.cmdOK.Location = New System.Drawing.Point(41, 10)
		Me.cmdOK.Name = "cmdOK"
		Me.cmdOK.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.cmdOK.Size = New System.Drawing.Size(58, 53)
		Me.cmdOK.TabIndex = 17
		Me.cmdOK.Text = "OK"
		Me.cmdOK.TextAlign = System.Drawing.ContentAlignment.BottomCenter
		Me.cmdOK.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
		Me.cmdOK.UseVisualStyleBackColor = False
		'
		'cmdCancel
		'
		Me.cmdCancel.BackColor = System.Drawing.SystemColors.Control
		Me.cmdCancel.Cursor = System.Windows.Forms.Cursors.Default
		Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
		Me.cmdCancel.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.cmdCancel.ForeColor = System.Drawing.SystemColors.ControlText
		Me.cmdCancel.Image = CType(resources.GetObject("cmdCancel.Image"), System.Drawing.Image)
		Me.cmdCancel.Location = New System.Drawing.Point(116, 11)
		Me.cmdCancel.Name = "cmdCancel"
		Me.cmdCancel.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.cmdCancel.Size = New System.Drawing.Size(58, 53)
		Me.cmdCancel.TabIndex = 16
		Me.cmdCancel.Text = "Cancel"
		Me.cmdCancel.TextAlign = System.Drawing.ContentAlignment.BottomCenter
		Me.cmdCancel.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
		Me.cmdCancel.UseVisualStyleBackColor = False
		'
		'cmdYesAllCancel
		'
		Me.cmdYesAllCancel.BackColor = System.Drawing.SystemColors.Control
		Me.cmdYesAllCancel.Cursor = System.Windows.Forms.Cursors.Default
		Me.cmdYesAllCancel.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.cmdYesAllCancel.ForeColor = System.Drawing.SystemColors.ControlText
		Me.cmdYesAllCancel.Location = New System.Drawing.Point(147, 22)
		Me.cmdYesAllCancel.Name = "cmdYesAllCancel"
		Me.cmdYesAllCancel.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.cmdYesAllCancel.Size = New System.Drawing.Size(73, 41)
		Me.cmdYesAllCancel.TabIndex = 15
		Me.cmdYesAllCancel.Text = "Cancel"
		Me.cmdYesAllCancel.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
		Me.cmdYesAllCancel.UseVisualStyleBackColor = False
		'
		'cmdYesAll
		'
		Me.cmdYesAll.BackColor = System.Drawing.SystemColors.Control
		Me.cmdYesAll.Cursor = System.Windows.Forms.Cursors.Default
		Me.cmdYesAll.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.cmdYesAll.ForeColor = System.Drawing.SystemColors.ControlText
		Me.cmdYesAll.Location = New System.Drawing.Point(75, 22)
		Me.cmdYesAll.Name = "cmdYesAll"
		Me.cmdYesAll.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.cmdYesAll.Size = New System.Drawing.Size(73, 41)
		Me.cmdYesAll.TabIndex = 14
		Me.cmdYesAll.Text = "Yes to All"
		Me.cmdYesAll.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
		Me.cmdYesAll.UseVisualStyleBackColor = False
		'
		'cmdYes
		'
		Me.cmdYes.BackColor = System.Drawing.SystemColors.Control
		Me.cmdYes.Cursor = System.Windows.Forms.Cursors.Default
		Me.cmdYes.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.cmdYes.ForeColor = System.Drawing.SystemColors.ControlText
		Me.cmdYes.Location = New System.Drawing.Point(3, 22)
		Me.cmdYes.Name = "cmdYes"
		Me.cmdYes.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.cmdYes.Size = New System.Drawing.Size(73, 41)
		Me.cmdYes.TabIndex = 13
		Me.cmdYes.Text = "Yes"
		Me.cmdYes.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
		Me.cmdYes.UseVisualStyleBackColor = False
		'
		'UserPrompt
		'
		Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
		Me.BackColor = System.Drawing.SystemColors.Control
		Me.ClientSize = New System.Drawing.Size(641, 91)
		Me.Controls.Add(Me.pnlButton)
		Me.Controls.Add(Me.pnlMessage)
		Me.Cursor = System.Windows.Forms.Cursors.Default
		Me.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
		Me.Location = New System.Drawing.Point(3, 19)
		Me.MaximizeBox = False
		Me.MinimizeBox = False
		Me.Name = "frmProgressMessage"
		Me.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.ShowInTaskbar = False
		Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
		Me.Text = "Excelerator"
		Me.pnlMessage.ResumeLayout(False)
		Me.pnlMessage.PerformLayout()
		Me.pnlButton.ResumeLayout(False)
		Me.ResumeLayout(False)

	End Sub
	Friend WithEvents pnlMessage As System.Windows.Forms.Panel
	Friend WithEvents pnlButton As System.Windows.Forms.Panel
	Public WithEvents chkDontShowAgain As System.Windows.Forms.CheckBox
    Public WithEvents cmdOK As Button
    Public WithEvents cmdCancel As Button
    Public WithEvents cmdYesAllCancel As System.Windows.Forms.Button
    Public WithEvents cmdYesAll As System.Windows.Forms.Button
    Public WithEvents cmdYes As System.Windows.Forms.Button
    Friend WithEvents lblMessage As System.Windows.Forms.Label
#End Region
End Class
End Namespace
