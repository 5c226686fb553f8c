<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmConfirmSave
	Inherits System.Windows.Forms.Form

	'Form overrides dispose to clean up the component list.
	<System.Diagnostics.DebuggerNonUserCode()> _
	Protected Overrides Sub Dispose(ByVal disposing As Boolean)
		Try
			If disposing AndAlso components IsNot Nothing Then
				components.Dispose()
			End If
		Finally
			MyBase.Dispose(disposing)
		End Try
	End Sub

	'Required by the Windows Form Designer
	Private components As System.ComponentModel.IContainer

	'NOTE: The following procedure is required by the Windows Form Designer
	'It can be modified using the Windows Form Designer.  
	'Do not modify it using the code editor.
	<System.Diagnostics.DebuggerStepThrough()> _
	Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmConfirmSave))
        Dim Style1 As C1.Win.C1List.Style = New C1.Win.C1List.Style()
        Dim Style2 As C1.Win.C1List.Style = New C1.Win.C1List.Style()
        Dim Style3 As C1.Win.C1List.Style = New C1.Win.C1List.Style()
        Dim Style4 As C1.Win.C1List.Style = New C1.Win.C1List.Style()
        Dim Style5 As C1.Win.C1List.Style = New C1.Win.C1List.Style()
        Dim Style6 As C1.Win.C1List.Style = New C1.Win.C1List.Style()
        Dim Style7 As C1.Win.C1List.Style = New C1.Win.C1List.Style()
        Dim Style8 As C1.Win.C1List.Style = New C1.Win.C1List.Style()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.picIcon = New System.Windows.Forms.PictureBox()
        Me.pnlClose = New System.Windows.Forms.Panel()
        Me.lblTitle = New System.Windows.Forms.Label()
        Me.pnlBottomBtn = New System.Windows.Forms.Panel()
        Me.CmdOk = New System.Windows.Forms.Button()
        Me.CmdCancel = New System.Windows.Forms.Button()
        Me.TDBDEffectiveDate = New System.Windows.Forms.DateTimePicker()
        Me.TDBDate = New System.Windows.Forms.DateTimePicker()
        Me.txtCompany = New System.Windows.Forms.TextBox()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.txtSheet = New System.Windows.Forms.TextBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.comboPeriod = New System.Windows.Forms.ComboBox()
        Me.cmbAction = New System.Windows.Forms.ComboBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.lblEffectiveDate = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.TxtDesc = New System.Windows.Forms.TextBox()
        Me.TxtJnl = New System.Windows.Forms.TextBox()
        Me.lblPrmtSave = New System.Windows.Forms.Label()
        Me.lblSvfile = New System.Windows.Forms.Label()
        Me.lblPath = New System.Windows.Forms.Label()
        Me.TDBCYear = New C1.Win.C1List.C1Combo()
        Me.Panel1.SuspendLayout()
        CType(Me.picIcon, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlBottomBtn.SuspendLayout()
        CType(Me.TDBCYear, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'Panel1
        '
        Me.Panel1.BackColor = System.Drawing.Color.White
        Me.Panel1.Controls.Add(Me.picIcon)
        Me.Panel1.Controls.Add(Me.pnlClose)
        Me.Panel1.Controls.Add(Me.lblTitle)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Top
        Me.Panel1.Location = New System.Drawing.Point(0, 0)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(353, 30)
        Me.Panel1.TabIndex = 59
        '
        'picIcon
        '
        Me.picIcon.BackColor = System.Drawing.Color.Transparent
        Me.picIcon.Location = New System.Drawing.Point(11, 5)
        Me.picIcon.Name = "picIcon"
        Me.picIcon.Size = New System.Drawing.Size(20, 20)
        Me.picIcon.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.picIcon.TabIndex = 14
        Me.picIcon.TabStop = False
        '
        'pnlClose
        '
        Me.pnlClose.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.pnlClose.BackColor = System.Drawing.Color.Transparent
        Me.pnlClose.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Center
        Me.pnlClose.Location = New System.Drawing.Point(310, -2)
        Me.pnlClose.Name = "pnlClose"
        Me.pnlClose.Size = New System.Drawing.Size(33, 23)
        Me.pnlClose.TabIndex = 0
        '
        'lblTitle
        '
        Me.lblTitle.AutoSize = True
        Me.lblTitle.BackColor = System.Drawing.Color.Transparent
        Me.lblTitle.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblTitle.ForeColor = System.Drawing.Color.Black
        Me.lblTitle.Location = New System.Drawing.Point(39, 7)
        Me.lblTitle.Name = "lblTitle"
        Me.lblTitle.Size = New System.Drawing.Size(103, 16)
        Me.lblTitle.TabIndex = 9
        Me.lblTitle.Text = "Journal Details"
        '
        'pnlBottomBtn
        '
        Me.pnlBottomBtn.BackColor = System.Drawing.Color.White
        Me.pnlBottomBtn.Controls.Add(Me.CmdOk)
        Me.pnlBottomBtn.Controls.Add(Me.CmdCancel)
        Me.pnlBottomBtn.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.pnlBottomBtn.Location = New System.Drawing.Point(0, 291)
        Me.pnlBottomBtn.Name = "pnlBottomBtn"
        Me.pnlBottomBtn.Size = New System.Drawing.Size(353, 35)
        Me.pnlBottomBtn.TabIndex = 60
        '
        'CmdOk
        '
        Me.CmdOk.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CmdOk.BackColor = System.Drawing.SystemColors.Control
        Me.CmdOk.Cursor = System.Windows.Forms.Cursors.Default
        Me.CmdOk.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CmdOk.ForeColor = System.Drawing.SystemColors.ControlText
        Me.CmdOk.Location = New System.Drawing.Point(203, 4)
        Me.CmdOk.Name = "CmdOk"
        Me.CmdOk.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.CmdOk.Size = New System.Drawing.Size(68, 26)
        Me.CmdOk.TabIndex = 5
        Me.CmdOk.Text = "&OK"
        Me.CmdOk.UseVisualStyleBackColor = False
        '
        'CmdCancel
        '
        Me.CmdCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CmdCancel.BackColor = System.Drawing.SystemColors.Control
        Me.CmdCancel.Cursor = System.Windows.Forms.Cursors.Default
        Me.CmdCancel.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CmdCancel.ForeColor = System.Drawing.SystemColors.ControlText
        Me.CmdCancel.Location = New System.Drawing.Point(277, 4)
        Me.CmdCancel.Name = "CmdCancel"
        Me.CmdCancel.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.CmdCancel.Size = New System.Drawing.Size(66, 26)
        Me.CmdCancel.TabIndex = 6
        Me.CmdCancel.Text = "&Cancel"
        Me.CmdCancel.UseVisualStyleBackColor = False
        '
        'TDBDEffectiveDate
        '
        Me.TDBDEffectiveDate.Location = New System.Drawing.Point(157, 256)
        Me.TDBDEffectiveDate.Name = "TDBDEffectiveDate"
        Me.TDBDEffectiveDate.Size = New System.Drawing.Size(177, 20)
        Me.TDBDEffectiveDate.TabIndex = 78
        '
        'TDBDate
        '
        Me.TDBDate.Location = New System.Drawing.Point(157, 230)
        Me.TDBDate.Name = "TDBDate"
        Me.TDBDate.Size = New System.Drawing.Size(177, 20)
        Me.TDBDate.TabIndex = 77
        '
        'txtCompany
        '
        Me.txtCompany.AcceptsReturn = True
        Me.txtCompany.BackColor = System.Drawing.SystemColors.Window
        Me.txtCompany.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtCompany.Enabled = False
        Me.txtCompany.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtCompany.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtCompany.Location = New System.Drawing.Point(157, 37)
        Me.txtCompany.MaxLength = 0
        Me.txtCompany.Name = "txtCompany"
        Me.txtCompany.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtCompany.Size = New System.Drawing.Size(177, 20)
        Me.txtCompany.TabIndex = 75
        '
        'Label6
        '
        Me.Label6.BackColor = System.Drawing.Color.Transparent
        Me.Label6.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label6.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label6.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label6.Location = New System.Drawing.Point(14, 38)
        Me.Label6.Name = "Label6"
        Me.Label6.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label6.Size = New System.Drawing.Size(78, 20)
        Me.Label6.TabIndex = 76
        Me.Label6.Text = "Company:"
        '
        'txtSheet
        '
        Me.txtSheet.AcceptsReturn = True
        Me.txtSheet.BackColor = System.Drawing.SystemColors.Window
        Me.txtSheet.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtSheet.Enabled = False
        Me.txtSheet.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtSheet.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtSheet.Location = New System.Drawing.Point(157, 63)
        Me.txtSheet.MaxLength = 0
        Me.txtSheet.Name = "txtSheet"
        Me.txtSheet.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtSheet.Size = New System.Drawing.Size(177, 20)
        Me.txtSheet.TabIndex = 73
        '
        'Label5
        '
        Me.Label5.BackColor = System.Drawing.Color.Transparent
        Me.Label5.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label5.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label5.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label5.Location = New System.Drawing.Point(14, 64)
        Me.Label5.Name = "Label5"
        Me.Label5.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label5.Size = New System.Drawing.Size(78, 20)
        Me.Label5.TabIndex = 74
        Me.Label5.Text = "Sheet:"
        '
        'comboPeriod
        '
        Me.comboPeriod.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comboPeriod.FormattingEnabled = True
        Me.comboPeriod.Items.AddRange(New Object() {" ", "01", "02", "03", "04", "05", "06", "07", "08", "09", "10", "11", "12", "13", "14", "15", "16", "17", "18"})
        Me.comboPeriod.Location = New System.Drawing.Point(157, 202)
        Me.comboPeriod.Name = "comboPeriod"
        Me.comboPeriod.Size = New System.Drawing.Size(177, 21)
        Me.comboPeriod.TabIndex = 72
        '
        'cmbAction
        '
        Me.cmbAction.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbAction.FormattingEnabled = True
        Me.cmbAction.Location = New System.Drawing.Point(157, 143)
        Me.cmbAction.Name = "cmbAction"
        Me.cmbAction.Size = New System.Drawing.Size(177, 21)
        Me.cmbAction.TabIndex = 70
        '
        'Label1
        '
        Me.Label1.BackColor = System.Drawing.Color.Transparent
        Me.Label1.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label1.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label1.Location = New System.Drawing.Point(14, 202)
        Me.Label1.Name = "Label1"
        Me.Label1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label1.Size = New System.Drawing.Size(78, 19)
        Me.Label1.TabIndex = 69
        Me.Label1.Text = "Period:"
        '
        'Label2
        '
        Me.Label2.BackColor = System.Drawing.Color.Transparent
        Me.Label2.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label2.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label2.Location = New System.Drawing.Point(14, 173)
        Me.Label2.Name = "Label2"
        Me.Label2.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label2.Size = New System.Drawing.Size(78, 20)
        Me.Label2.TabIndex = 68
        Me.Label2.Text = "Year:"
        '
        'lblEffectiveDate
        '
        Me.lblEffectiveDate.BackColor = System.Drawing.Color.Transparent
        Me.lblEffectiveDate.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblEffectiveDate.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblEffectiveDate.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblEffectiveDate.Location = New System.Drawing.Point(14, 256)
        Me.lblEffectiveDate.Name = "lblEffectiveDate"
        Me.lblEffectiveDate.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblEffectiveDate.Size = New System.Drawing.Size(95, 19)
        Me.lblEffectiveDate.TabIndex = 67
        Me.lblEffectiveDate.Text = "Effective Date:"
        '
        'Label4
        '
        Me.Label4.BackColor = System.Drawing.Color.Transparent
        Me.Label4.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label4.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label4.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label4.Location = New System.Drawing.Point(14, 230)
        Me.Label4.Name = "Label4"
        Me.Label4.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label4.Size = New System.Drawing.Size(58, 17)
        Me.Label4.TabIndex = 66
        Me.Label4.Text = "Date:"
        '
        'TxtDesc
        '
        Me.TxtDesc.AcceptsReturn = True
        Me.TxtDesc.BackColor = System.Drawing.SystemColors.Window
        Me.TxtDesc.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.TxtDesc.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TxtDesc.ForeColor = System.Drawing.SystemColors.WindowText
        Me.TxtDesc.Location = New System.Drawing.Point(157, 115)
        Me.TxtDesc.MaxLength = 0
        Me.TxtDesc.Name = "TxtDesc"
        Me.TxtDesc.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.TxtDesc.Size = New System.Drawing.Size(177, 20)
        Me.TxtDesc.TabIndex = 62
        '
        'TxtJnl
        '
        Me.TxtJnl.AcceptsReturn = True
        Me.TxtJnl.BackColor = System.Drawing.SystemColors.Window
        Me.TxtJnl.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.TxtJnl.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TxtJnl.ForeColor = System.Drawing.SystemColors.WindowText
        Me.TxtJnl.Location = New System.Drawing.Point(157, 89)
        Me.TxtJnl.MaxLength = 0
        Me.TxtJnl.Name = "TxtJnl"
        Me.TxtJnl.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.TxtJnl.Size = New System.Drawing.Size(177, 20)
        Me.TxtJnl.TabIndex = 61
        '
        'lblPrmtSave
        '
        Me.lblPrmtSave.BackColor = System.Drawing.Color.Transparent
        Me.lblPrmtSave.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblPrmtSave.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblPrmtSave.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblPrmtSave.Location = New System.Drawing.Point(14, 119)
        Me.lblPrmtSave.Name = "lblPrmtSave"
        Me.lblPrmtSave.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblPrmtSave.Size = New System.Drawing.Size(78, 19)
        Me.lblPrmtSave.TabIndex = 65
        Me.lblPrmtSave.Text = "Description"
        '
        'lblSvfile
        '
        Me.lblSvfile.BackColor = System.Drawing.Color.Transparent
        Me.lblSvfile.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblSvfile.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblSvfile.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblSvfile.Location = New System.Drawing.Point(14, 90)
        Me.lblSvfile.Name = "lblSvfile"
        Me.lblSvfile.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblSvfile.Size = New System.Drawing.Size(78, 20)
        Me.lblSvfile.TabIndex = 64
        Me.lblSvfile.Text = "Journal No:"
        '
        'lblPath
        '
        Me.lblPath.BackColor = System.Drawing.Color.Transparent
        Me.lblPath.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblPath.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblPath.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblPath.Location = New System.Drawing.Point(14, 147)
        Me.lblPath.Name = "lblPath"
        Me.lblPath.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblPath.Size = New System.Drawing.Size(58, 17)
        Me.lblPath.TabIndex = 63
        Me.lblPath.Text = "Action"
        '
        'TDBCYear
        '
        Me.TDBCYear.AddItemSeparator = Global.Microsoft.VisualBasic.ChrW(59)
        Me.TDBCYear.Caption = ""
        Me.TDBCYear.CaptionHeight = 17
        Me.TDBCYear.CaptionStyle = Style1
        Me.TDBCYear.CharacterCasing = System.Windows.Forms.CharacterCasing.Normal
        Me.TDBCYear.ColumnCaptionHeight = 17
        Me.TDBCYear.ColumnFooterHeight = 17
        Me.TDBCYear.ContentHeight = 15
        Me.TDBCYear.DeadAreaBackColor = System.Drawing.Color.Empty
        Me.TDBCYear.EditorBackColor = System.Drawing.SystemColors.Window
        Me.TDBCYear.EditorFont = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TDBCYear.EditorForeColor = System.Drawing.SystemColors.WindowText
        Me.TDBCYear.EditorHeight = 15
        Me.TDBCYear.EvenRowStyle = Style2
        Me.TDBCYear.FooterStyle = Style3
        Me.TDBCYear.HeadingStyle = Style4
        Me.TDBCYear.HighLightRowStyle = Style5
        Me.TDBCYear.Images.Add(CType(resources.GetObject("TDBCYear.Images"), System.Drawing.Image))
        Me.TDBCYear.ItemHeight = 15
        Me.TDBCYear.Location = New System.Drawing.Point(157, 172)
        Me.TDBCYear.MatchEntryTimeout = CType(2000, Long)
        Me.TDBCYear.MaxDropDownItems = CType(5, Short)
        Me.TDBCYear.MaxLength = 32767
        Me.TDBCYear.MouseCursor = System.Windows.Forms.Cursors.Default
        Me.TDBCYear.Name = "TDBCYear"
        Me.TDBCYear.OddRowStyle = Style6
        Me.TDBCYear.RowDivider.Color = System.Drawing.Color.DarkGray
        Me.TDBCYear.RowDivider.Style = C1.Win.C1List.LineStyleEnum.None
        Me.TDBCYear.RowSubDividerColor = System.Drawing.Color.DarkGray
        Me.TDBCYear.SelectedStyle = Style7
        Me.TDBCYear.Size = New System.Drawing.Size(177, 21)
        Me.TDBCYear.Style = Style8
        Me.TDBCYear.TabIndex = 79
        Me.TDBCYear.Text = "C1Combo1"
        Me.TDBCYear.PropBag = resources.GetString("TDBCYear.PropBag")
        '
        'FrmConfirmSave
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.White
        Me.ClientSize = New System.Drawing.Size(353, 326)
        Me.ControlBox = False
        Me.Controls.Add(Me.TDBCYear)
        Me.Controls.Add(Me.TDBDEffectiveDate)
        Me.Controls.Add(Me.TDBDate)
        Me.Controls.Add(Me.txtCompany)
        Me.Controls.Add(Me.Label6)
        Me.Controls.Add(Me.txtSheet)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.comboPeriod)
        Me.Controls.Add(Me.cmbAction)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.lblEffectiveDate)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.TxtDesc)
        Me.Controls.Add(Me.TxtJnl)
        Me.Controls.Add(Me.lblPrmtSave)
        Me.Controls.Add(Me.lblSvfile)
        Me.Controls.Add(Me.lblPath)
        Me.Controls.Add(Me.Panel1)
        Me.Controls.Add(Me.pnlBottomBtn)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.KeyPreview = True
        Me.Name = "FrmConfirmSave"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.TopMost = True
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        CType(Me.picIcon, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlBottomBtn.ResumeLayout(False)
        CType(Me.TDBCYear, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Panel1 As Panel
    Friend WithEvents picIcon As PictureBox
    Friend WithEvents pnlClose As Panel
    Friend WithEvents lblTitle As Label
    Friend WithEvents pnlBottomBtn As Panel
    Public WithEvents CmdOk As Button
    Public WithEvents CmdCancel As Button
    Friend WithEvents TDBDEffectiveDate As DateTimePicker
    Friend WithEvents TDBDate As DateTimePicker
    Public WithEvents txtCompany As TextBox
    Public WithEvents Label6 As Label
    Public WithEvents txtSheet As TextBox
    Public WithEvents Label5 As Label
    Friend WithEvents comboPeriod As ComboBox
    Friend WithEvents cmbAction As ComboBox
    Public WithEvents Label1 As Label
    Public WithEvents Label2 As Label
    Public WithEvents lblEffectiveDate As Label
    Public WithEvents Label4 As Label
    Public WithEvents TxtDesc As TextBox
    Public WithEvents TxtJnl As TextBox
    Public WithEvents lblPrmtSave As Label
    Public WithEvents lblSvfile As Label
    Public WithEvents lblPath As Label
    Friend WithEvents TDBCYear As C1.Win.C1List.C1Combo
End Class
