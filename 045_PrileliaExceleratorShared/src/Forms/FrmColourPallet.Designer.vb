Namespace Prilelia.Excelerator.Shared.Forms
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmColourPallet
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
    Public WithEvents chkAltRngColor As System.Windows.Forms.CheckBox
    Public WithEvents chkRngColor As System.Windows.Forms.CheckBox
	'NOTE: The following procedure is required by the Windows Form Designer
	'It can be modified using the Windows Form Designer.
	'Do not modify it using the code editor.
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmColourPallet))
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.chkAltRngColor = New System.Windows.Forms.CheckBox()
        Me.chkRngColor = New System.Windows.Forms.CheckBox()
        Me.Panel2 = New System.Windows.Forms.Panel()
        Me.cmdExit = New System.Windows.Forms.Button()
        Me.cmdSave = New System.Windows.Forms.Button()
        Me.pnlColumnColours = New System.Windows.Forms.Panel()
        Me.cmdClmColour = New System.Windows.Forms.Button()
        Me.cmdHeadColour = New System.Windows.Forms.Button()
        Me.txtHeadColour = New System.Windows.Forms.TextBox()
        Me.lblHeadColour = New System.Windows.Forms.Label()
        Me.txtClmColour = New System.Windows.Forms.TextBox()
        Me.lblClmcolour = New System.Windows.Forms.Label()
        Me.pnlAltColour = New System.Windows.Forms.Panel()
        Me.cmdAltColour = New System.Windows.Forms.Button()
        Me.txtAltColour = New System.Windows.Forms.TextBox()
        Me.lblAltColour = New System.Windows.Forms.Label()
        Me.ColorDialog1 = New System.Windows.Forms.ColorDialog()
        Me.pnlContents.SuspendLayout()
        Me.pnlHeading.SuspendLayout()
        Me.Panel2.SuspendLayout()
        Me.pnlColumnColours.SuspendLayout()
        Me.pnlAltColour.SuspendLayout()
        Me.SuspendLayout()
        '
        'lblTitle
        '
        Me.lblTitle.Size = New System.Drawing.Size(124, 14)
        Me.lblTitle.Text = "Pick Range Colours"
        '
        'pnlContents
        '
        Me.pnlContents.Controls.Add(Me.pnlAltColour)
        Me.pnlContents.Controls.Add(Me.pnlColumnColours)
        Me.pnlContents.Controls.Add(Me.Panel2)
        Me.pnlContents.Controls.Add(Me.chkAltRngColor)
        Me.pnlContents.Controls.Add(Me.chkRngColor)
        Me.pnlContents.Location = New System.Drawing.Point(3, 29)
        Me.pnlContents.Size = New System.Drawing.Size(327, 341)
        '
        'pnlHeading
        '
        Me.pnlHeading.Size = New System.Drawing.Size(340, 30)
        '
        'chkAltRngColor
        '
        Me.chkAltRngColor.BackColor = System.Drawing.Color.Transparent
        Me.chkAltRngColor.Cursor = System.Windows.Forms.Cursors.Default
        Me.chkAltRngColor.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkAltRngColor.ForeColor = System.Drawing.SystemColors.ControlText
        Me.chkAltRngColor.Location = New System.Drawing.Point(15, 155)
        Me.chkAltRngColor.Name = "chkAltRngColor"
        Me.chkAltRngColor.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.chkAltRngColor.Size = New System.Drawing.Size(274, 25)
        Me.chkAltRngColor.TabIndex = 2
        Me.chkAltRngColor.Text = "Enable Alternate Range Color"
        Me.chkAltRngColor.UseVisualStyleBackColor = False
        '
        'chkRngColor
        '
        Me.chkRngColor.BackColor = System.Drawing.Color.Transparent
        Me.chkRngColor.Cursor = System.Windows.Forms.Cursors.Default
        Me.chkRngColor.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkRngColor.ForeColor = System.Drawing.SystemColors.ControlText
        Me.chkRngColor.Location = New System.Drawing.Point(15, 36)
        Me.chkRngColor.Name = "chkRngColor"
        Me.chkRngColor.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.chkRngColor.Size = New System.Drawing.Size(299, 21)
        Me.chkRngColor.TabIndex = 0
        Me.chkRngColor.Text = "Enable Range Color"
        Me.chkRngColor.UseVisualStyleBackColor = False
        '
        'Panel2
        '
        Me.Panel2.BackColor = System.Drawing.Color.White
        Me.Panel2.Controls.Add(Me.cmdExit)
        Me.Panel2.Controls.Add(Me.cmdSave)
        Me.Panel2.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Panel2.Location = New System.Drawing.Point(0, 283)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(327, 58)
        Me.Panel2.TabIndex = 22
        '
        'cmdExit
        '
        Me.cmdExit.BackColor = System.Drawing.SystemColors.Control
        Me.cmdExit.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdExit.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdExit.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdExit.Image = Global.My.Resources.Resources.exit_1
        Me.cmdExit.Location = New System.Drawing.Point(244, 5)
        Me.cmdExit.Name = "cmdExit"
        Me.cmdExit.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdExit.Size = New System.Drawing.Size(69, 50)
        Me.cmdExit.TabIndex = 56
        Me.cmdExit.Text = "Exit"
        Me.cmdExit.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        Me.cmdExit.UseVisualStyleBackColor = False
        '
        'cmdSave
        '
        Me.cmdSave.BackColor = System.Drawing.SystemColors.Control
        Me.cmdSave.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdSave.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdSave.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdSave.Image = Global.My.Resources.Resources.save
        Me.cmdSave.Location = New System.Drawing.Point(162, 5)
        Me.cmdSave.Name = "cmdSave"
        Me.cmdSave.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdSave.Size = New System.Drawing.Size(69, 50)
        Me.cmdSave.TabIndex = 55
        Me.cmdSave.Text = "Save"
        Me.cmdSave.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        Me.cmdSave.UseVisualStyleBackColor = False
        '
        'pnlColumnColours
        '
        Me.pnlColumnColours.Controls.Add(Me.cmdClmColour)
        Me.pnlColumnColours.Controls.Add(Me.cmdHeadColour)
        Me.pnlColumnColours.Controls.Add(Me.txtHeadColour)
        Me.pnlColumnColours.Controls.Add(Me.lblHeadColour)
        Me.pnlColumnColours.Controls.Add(Me.txtClmColour)
        Me.pnlColumnColours.Controls.Add(Me.lblClmcolour)
        Me.pnlColumnColours.Location = New System.Drawing.Point(11, 65)
        Me.pnlColumnColours.Name = "pnlColumnColours"
        Me.pnlColumnColours.Size = New System.Drawing.Size(303, 76)
        Me.pnlColumnColours.TabIndex = 23
        '
        'cmdClmColour
        '
        Me.cmdClmColour.BackColor = System.Drawing.SystemColors.Control
        Me.cmdClmColour.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdClmColour.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdClmColour.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdClmColour.Image = CType(resources.GetObject("cmdClmColour.Image"), System.Drawing.Image)
        Me.cmdClmColour.Location = New System.Drawing.Point(255, 10)
        Me.cmdClmColour.Name = "cmdClmColour"
        Me.cmdClmColour.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdClmColour.Size = New System.Drawing.Size(20, 20)
        Me.cmdClmColour.TabIndex = 12
        Me.cmdClmColour.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.cmdClmColour.UseVisualStyleBackColor = False
        '
        'cmdHeadColour
        '
        Me.cmdHeadColour.BackColor = System.Drawing.SystemColors.Control
        Me.cmdHeadColour.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdHeadColour.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdHeadColour.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdHeadColour.Image = CType(resources.GetObject("cmdHeadColour.Image"), System.Drawing.Image)
        Me.cmdHeadColour.Location = New System.Drawing.Point(255, 39)
        Me.cmdHeadColour.Name = "cmdHeadColour"
        Me.cmdHeadColour.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdHeadColour.Size = New System.Drawing.Size(20, 20)
        Me.cmdHeadColour.TabIndex = 11
        Me.cmdHeadColour.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.cmdHeadColour.UseVisualStyleBackColor = False
        '
        'txtHeadColour
        '
        Me.txtHeadColour.AcceptsReturn = True
        Me.txtHeadColour.BackColor = System.Drawing.SystemColors.Window
        Me.txtHeadColour.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtHeadColour.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtHeadColour.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtHeadColour.Location = New System.Drawing.Point(152, 39)
        Me.txtHeadColour.MaxLength = 0
        Me.txtHeadColour.Name = "txtHeadColour"
        Me.txtHeadColour.ReadOnly = True
        Me.txtHeadColour.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtHeadColour.Size = New System.Drawing.Size(106, 20)
        Me.txtHeadColour.TabIndex = 9
        '
        'lblHeadColour
        '
        Me.lblHeadColour.BackColor = System.Drawing.Color.Transparent
        Me.lblHeadColour.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblHeadColour.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblHeadColour.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblHeadColour.Location = New System.Drawing.Point(16, 39)
        Me.lblHeadColour.Name = "lblHeadColour"
        Me.lblHeadColour.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblHeadColour.Size = New System.Drawing.Size(125, 18)
        Me.lblHeadColour.TabIndex = 10
        Me.lblHeadColour.Text = "Heading Colour"
        '
        'txtClmColour
        '
        Me.txtClmColour.AcceptsReturn = True
        Me.txtClmColour.BackColor = System.Drawing.SystemColors.Window
        Me.txtClmColour.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtClmColour.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtClmColour.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtClmColour.Location = New System.Drawing.Point(152, 10)
        Me.txtClmColour.MaxLength = 0
        Me.txtClmColour.Name = "txtClmColour"
        Me.txtClmColour.ReadOnly = True
        Me.txtClmColour.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtClmColour.Size = New System.Drawing.Size(106, 20)
        Me.txtClmColour.TabIndex = 7
        '
        'lblClmcolour
        '
        Me.lblClmcolour.BackColor = System.Drawing.Color.Transparent
        Me.lblClmcolour.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblClmcolour.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblClmcolour.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblClmcolour.Location = New System.Drawing.Point(16, 12)
        Me.lblClmcolour.Name = "lblClmcolour"
        Me.lblClmcolour.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblClmcolour.Size = New System.Drawing.Size(129, 18)
        Me.lblClmcolour.TabIndex = 8
        Me.lblClmcolour.Text = "Column Colour"
        '
        'pnlAltColour
        '
        Me.pnlAltColour.Controls.Add(Me.cmdAltColour)
        Me.pnlAltColour.Controls.Add(Me.txtAltColour)
        Me.pnlAltColour.Controls.Add(Me.lblAltColour)
        Me.pnlAltColour.Location = New System.Drawing.Point(13, 192)
        Me.pnlAltColour.Name = "pnlAltColour"
        Me.pnlAltColour.Size = New System.Drawing.Size(301, 49)
        Me.pnlAltColour.TabIndex = 24
        '
        'cmdAltColour
        '
        Me.cmdAltColour.BackColor = System.Drawing.SystemColors.Control
        Me.cmdAltColour.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdAltColour.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdAltColour.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdAltColour.Image = CType(resources.GetObject("cmdAltColour.Image"), System.Drawing.Image)
        Me.cmdAltColour.Location = New System.Drawing.Point(255, 12)
        Me.cmdAltColour.Name = "cmdAltColour"
        Me.cmdAltColour.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdAltColour.Size = New System.Drawing.Size(20, 20)
        Me.cmdAltColour.TabIndex = 13
        Me.cmdAltColour.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.cmdAltColour.UseVisualStyleBackColor = False
        '
        'txtAltColour
        '
        Me.txtAltColour.AcceptsReturn = True
        Me.txtAltColour.BackColor = System.Drawing.SystemColors.Window
        Me.txtAltColour.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtAltColour.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtAltColour.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtAltColour.Location = New System.Drawing.Point(150, 12)
        Me.txtAltColour.MaxLength = 0
        Me.txtAltColour.Name = "txtAltColour"
        Me.txtAltColour.ReadOnly = True
        Me.txtAltColour.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtAltColour.Size = New System.Drawing.Size(106, 20)
        Me.txtAltColour.TabIndex = 9
        '
        'lblAltColour
        '
        Me.lblAltColour.BackColor = System.Drawing.Color.Transparent
        Me.lblAltColour.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblAltColour.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblAltColour.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblAltColour.Location = New System.Drawing.Point(14, 14)
        Me.lblAltColour.Name = "lblAltColour"
        Me.lblAltColour.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblAltColour.Size = New System.Drawing.Size(129, 18)
        Me.lblAltColour.TabIndex = 10
        Me.lblAltColour.Text = "Alternate Colour"
        '
        'frmColourPallet
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.White
        Me.ClientSize = New System.Drawing.Size(340, 375)
        Me.Cursor = System.Windows.Forms.Cursors.Default
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Location = New System.Drawing.Point(3, 22)
        Me.Name = "frmColourPallet"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.TopMost = True
        Me.pnlContents.ResumeLayout(False)
        Me.pnlHeading.ResumeLayout(False)
        Me.pnlHeading.PerformLayout()
        Me.Panel2.ResumeLayout(False)
        Me.pnlColumnColours.ResumeLayout(False)
        Me.pnlColumnColours.PerformLayout()
        Me.pnlAltColour.ResumeLayout(False)
        Me.pnlAltColour.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents Panel2 As System.Windows.Forms.Panel
    Friend WithEvents cmdExit As System.Windows.Forms.Button
    Friend WithEvents cmdSave As System.Windows.Forms.Button
    Friend WithEvents pnlColumnColours As System.Windows.Forms.Panel
    Friend WithEvents txtClmColour As System.Windows.Forms.TextBox
    Friend WithEvents lblClmcolour As System.Windows.Forms.Label
    Friend WithEvents txtHeadColour As System.Windows.Forms.TextBox
    Friend WithEvents lblHeadColour As System.Windows.Forms.Label
    Friend WithEvents cmdClmColour As System.Windows.Forms.Button
    Friend WithEvents cmdHeadColour As System.Windows.Forms.Button
    Friend WithEvents pnlAltColour As System.Windows.Forms.Panel
    Friend WithEvents cmdAltColour As System.Windows.Forms.Button
    Friend WithEvents txtAltColour As System.Windows.Forms.TextBox
    Friend WithEvents lblAltColour As System.Windows.Forms.Label
    Friend WithEvents ColorDialog1 As System.Windows.Forms.ColorDialog
#End Region
End Class
End Namespace
