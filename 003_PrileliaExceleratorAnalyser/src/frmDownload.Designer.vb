<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmDownload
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmDownload))
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.picIcon = New System.Windows.Forms.PictureBox()
        Me.pnlClose = New System.Windows.Forms.Panel()
        Me.lblTitle = New System.Windows.Forms.Label()
        Me.pnlBottomBtn = New System.Windows.Forms.Panel()
        Me.CmdOk = New System.Windows.Forms.Button()
        Me.CmdCancel = New System.Windows.Forms.Button()
        Me.frmBudgetCodes = New System.Windows.Forms.GroupBox()
        Me.TDBCBudgetCode_1 = New C1.Win.C1List.C1Combo()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.TDBCBudgetCode_12 = New C1.Win.C1List.C1Combo()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.TDBCBudgetCode_11 = New C1.Win.C1List.C1Combo()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.TDBCBudgetCode_10 = New C1.Win.C1List.C1Combo()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.TDBCBudgetCode_9 = New C1.Win.C1List.C1Combo()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.TDBCBudgetCode_8 = New C1.Win.C1List.C1Combo()
        Me.Label12 = New System.Windows.Forms.Label()
        Me.TDBCBudgetCode_7 = New C1.Win.C1List.C1Combo()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.TDBCBudgetCode_6 = New C1.Win.C1List.C1Combo()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.TDBCBudgetCode_5 = New C1.Win.C1List.C1Combo()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.TDBCBudgetCode_4 = New C1.Win.C1List.C1Combo()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.TDBCBudgetCode_3 = New C1.Win.C1List.C1Combo()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.TDBCBudgetCode_2 = New C1.Win.C1List.C1Combo()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.fraOptions = New System.Windows.Forms.GroupBox()
        Me.chkTurnCalcOff = New System.Windows.Forms.CheckBox()
        Me.chkPCSWithNoBudgets = New System.Windows.Forms.CheckBox()
        Me.chkUsePCsOnSpreadsheet = New System.Windows.Forms.CheckBox()
        Me.Label13 = New System.Windows.Forms.Label()
        Me.TDBCPeriodNumber = New C1.Win.C1List.C1Combo()
        Me.fraRanges = New System.Windows.Forms.GroupBox()
        Me.GroupBox7 = New System.Windows.Forms.GroupBox()
        Me.cmdClearAllConditions = New System.Windows.Forms.Button()
        Me.TDBLType = New C1.Win.C1List.C1List()
        Me.fraConditions = New System.Windows.Forms.GroupBox()
        Me.TDBNCondValue2 = New C1.Win.C1Input.C1NumericEdit()
        Me.TDBNCondValue1 = New C1.Win.C1Input.C1NumericEdit()
        Me.TDBNCondValue0 = New C1.Win.C1Input.C1NumericEdit()
        Me.TDBCCondition2 = New C1.Win.C1List.C1Combo()
        Me.TDBCField2 = New C1.Win.C1List.C1Combo()
        Me.TDBCCondition1 = New C1.Win.C1List.C1Combo()
        Me.TDBCCondition0 = New C1.Win.C1List.C1Combo()
        Me.TDBCField1 = New C1.Win.C1List.C1Combo()
        Me.TDBCField0 = New C1.Win.C1List.C1Combo()
        Me.fraCostCentreRanges = New System.Windows.Forms.GroupBox()
        Me.Label18 = New System.Windows.Forms.Label()
        Me.tdbcEndAccountCode = New C1.Win.C1List.C1Combo()
        Me.Label19 = New System.Windows.Forms.Label()
        Me.tdbcStartAccountCode = New C1.Win.C1List.C1Combo()
        Me.Label16 = New System.Windows.Forms.Label()
        Me.tdbcEndCostCentre = New C1.Win.C1List.C1Combo()
        Me.Label17 = New System.Windows.Forms.Label()
        Me.tdbcStartCostCentre = New C1.Win.C1List.C1Combo()
        Me.txtEndAccountCode = New System.Windows.Forms.TextBox()
        Me.txtStartAccountCode = New System.Windows.Forms.TextBox()
        Me.txtEndCostCentre = New System.Windows.Forms.TextBox()
        Me.txtStartCostCentre = New System.Windows.Forms.TextBox()
        Me.fraNominalCodeRanges = New System.Windows.Forms.GroupBox()
        Me.LblEndRng = New System.Windows.Forms.Label()
        Me.TDBCEndPostingCode = New C1.Win.C1List.C1Combo()
        Me.LblStRng = New System.Windows.Forms.Label()
        Me.TDBCStartPostingCode = New C1.Win.C1List.C1Combo()
        Me.txtEndPostingCode = New System.Windows.Forms.TextBox()
        Me.txtStartPostingCode = New System.Windows.Forms.TextBox()
        Me.Panel1.SuspendLayout()
        CType(Me.picIcon, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlBottomBtn.SuspendLayout()
        Me.frmBudgetCodes.SuspendLayout()
        CType(Me.TDBCBudgetCode_1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TDBCBudgetCode_12, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TDBCBudgetCode_11, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TDBCBudgetCode_10, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TDBCBudgetCode_9, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TDBCBudgetCode_8, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TDBCBudgetCode_7, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TDBCBudgetCode_6, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TDBCBudgetCode_5, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TDBCBudgetCode_4, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TDBCBudgetCode_3, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TDBCBudgetCode_2, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.fraOptions.SuspendLayout()
        CType(Me.TDBCPeriodNumber, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.fraRanges.SuspendLayout()
        Me.GroupBox7.SuspendLayout()
        CType(Me.TDBLType, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.fraConditions.SuspendLayout()
        CType(Me.TDBNCondValue2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TDBNCondValue1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TDBNCondValue0, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TDBCCondition2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TDBCField2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TDBCCondition1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TDBCCondition0, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TDBCField1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TDBCField0, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.fraCostCentreRanges.SuspendLayout()
        CType(Me.tdbcEndAccountCode, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.tdbcStartAccountCode, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.tdbcEndCostCentre, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.tdbcStartCostCentre, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.fraNominalCodeRanges.SuspendLayout()
        CType(Me.TDBCEndPostingCode, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TDBCStartPostingCode, System.ComponentModel.ISupportInitialize).BeginInit()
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
        Me.Panel1.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(1341, 46)
        Me.Panel1.TabIndex = 55
        '
        'picIcon
        '
        Me.picIcon.BackColor = System.Drawing.Color.Transparent
        Me.picIcon.Location = New System.Drawing.Point(16, 8)
        Me.picIcon.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.picIcon.Name = "picIcon"
        Me.picIcon.Size = New System.Drawing.Size(30, 31)
        Me.picIcon.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.picIcon.TabIndex = 14
        Me.picIcon.TabStop = False
        '
        'pnlClose
        '
        Me.pnlClose.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.pnlClose.BackColor = System.Drawing.Color.Transparent
        Me.pnlClose.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Center
        Me.pnlClose.Location = New System.Drawing.Point(1276, -3)
        Me.pnlClose.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.pnlClose.Name = "pnlClose"
        Me.pnlClose.Size = New System.Drawing.Size(50, 35)
        Me.pnlClose.TabIndex = 0
        '
        'lblTitle
        '
        Me.lblTitle.AutoSize = True
        Me.lblTitle.BackColor = System.Drawing.Color.Transparent
        Me.lblTitle.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblTitle.ForeColor = System.Drawing.Color.Black
        Me.lblTitle.Location = New System.Drawing.Point(58, 11)
        Me.lblTitle.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblTitle.Name = "lblTitle"
        Me.lblTitle.Size = New System.Drawing.Size(149, 24)
        Me.lblTitle.TabIndex = 9
        Me.lblTitle.Text = "Budget Master"
        '
        'pnlBottomBtn
        '
        Me.pnlBottomBtn.BackColor = System.Drawing.Color.White
        Me.pnlBottomBtn.Controls.Add(Me.CmdOk)
        Me.pnlBottomBtn.Controls.Add(Me.CmdCancel)
        Me.pnlBottomBtn.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.pnlBottomBtn.Location = New System.Drawing.Point(0, 763)
        Me.pnlBottomBtn.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.pnlBottomBtn.Name = "pnlBottomBtn"
        Me.pnlBottomBtn.Size = New System.Drawing.Size(1341, 54)
        Me.pnlBottomBtn.TabIndex = 56
        '
        'CmdOk
        '
        Me.CmdOk.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CmdOk.BackColor = System.Drawing.SystemColors.Control
        Me.CmdOk.Cursor = System.Windows.Forms.Cursors.Default
        Me.CmdOk.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CmdOk.ForeColor = System.Drawing.SystemColors.ControlText
        Me.CmdOk.Location = New System.Drawing.Point(1116, 6)
        Me.CmdOk.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.CmdOk.Name = "CmdOk"
        Me.CmdOk.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.CmdOk.Size = New System.Drawing.Size(102, 40)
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
        Me.CmdCancel.Location = New System.Drawing.Point(1227, 6)
        Me.CmdCancel.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.CmdCancel.Name = "CmdCancel"
        Me.CmdCancel.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.CmdCancel.Size = New System.Drawing.Size(99, 40)
        Me.CmdCancel.TabIndex = 6
        Me.CmdCancel.Text = "&Cancel"
        Me.CmdCancel.UseVisualStyleBackColor = False
        '
        'frmBudgetCodes
        '
        Me.frmBudgetCodes.Controls.Add(Me.TDBCBudgetCode_1)
        Me.frmBudgetCodes.Controls.Add(Me.Label7)
        Me.frmBudgetCodes.Controls.Add(Me.TDBCBudgetCode_12)
        Me.frmBudgetCodes.Controls.Add(Me.Label8)
        Me.frmBudgetCodes.Controls.Add(Me.TDBCBudgetCode_11)
        Me.frmBudgetCodes.Controls.Add(Me.Label9)
        Me.frmBudgetCodes.Controls.Add(Me.TDBCBudgetCode_10)
        Me.frmBudgetCodes.Controls.Add(Me.Label10)
        Me.frmBudgetCodes.Controls.Add(Me.TDBCBudgetCode_9)
        Me.frmBudgetCodes.Controls.Add(Me.Label11)
        Me.frmBudgetCodes.Controls.Add(Me.TDBCBudgetCode_8)
        Me.frmBudgetCodes.Controls.Add(Me.Label12)
        Me.frmBudgetCodes.Controls.Add(Me.TDBCBudgetCode_7)
        Me.frmBudgetCodes.Controls.Add(Me.Label6)
        Me.frmBudgetCodes.Controls.Add(Me.TDBCBudgetCode_6)
        Me.frmBudgetCodes.Controls.Add(Me.Label5)
        Me.frmBudgetCodes.Controls.Add(Me.TDBCBudgetCode_5)
        Me.frmBudgetCodes.Controls.Add(Me.Label4)
        Me.frmBudgetCodes.Controls.Add(Me.TDBCBudgetCode_4)
        Me.frmBudgetCodes.Controls.Add(Me.Label3)
        Me.frmBudgetCodes.Controls.Add(Me.TDBCBudgetCode_3)
        Me.frmBudgetCodes.Controls.Add(Me.Label2)
        Me.frmBudgetCodes.Controls.Add(Me.TDBCBudgetCode_2)
        Me.frmBudgetCodes.Controls.Add(Me.Label1)
        Me.frmBudgetCodes.Location = New System.Drawing.Point(9, 23)
        Me.frmBudgetCodes.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.frmBudgetCodes.Name = "frmBudgetCodes"
        Me.frmBudgetCodes.Padding = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.frmBudgetCodes.Size = New System.Drawing.Size(1292, 117)
        Me.frmBudgetCodes.TabIndex = 57
        Me.frmBudgetCodes.TabStop = False
        Me.frmBudgetCodes.Text = "Budget Codes"
        '
        'TDBCBudgetCode_1
        '
        Me.TDBCBudgetCode_1.AddItemSeparator = Global.Microsoft.VisualBasic.ChrW(59)
        Me.TDBCBudgetCode_1.Caption = ""
        Me.TDBCBudgetCode_1.CaptionHeight = 17
        Me.TDBCBudgetCode_1.CharacterCasing = System.Windows.Forms.CharacterCasing.Normal
        Me.TDBCBudgetCode_1.ColumnCaptionHeight = 17
        Me.TDBCBudgetCode_1.ColumnFooterHeight = 17
        Me.TDBCBudgetCode_1.DeadAreaBackColor = System.Drawing.Color.Empty
        Me.TDBCBudgetCode_1.DropDownWidth = 200
        Me.TDBCBudgetCode_1.EditorBackColor = System.Drawing.SystemColors.Window
        Me.TDBCBudgetCode_1.EditorFont = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TDBCBudgetCode_1.EditorForeColor = System.Drawing.SystemColors.WindowText
        Me.TDBCBudgetCode_1.Images.Add(CType(resources.GetObject("TDBCBudgetCode_1.Images"), System.Drawing.Image))
        Me.TDBCBudgetCode_1.ItemHeight = 15
        Me.TDBCBudgetCode_1.Location = New System.Drawing.Point(66, 29)
        Me.TDBCBudgetCode_1.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.TDBCBudgetCode_1.MatchEntryTimeout = CType(2000, Long)
        Me.TDBCBudgetCode_1.MaxDropDownItems = CType(5, Short)
        Me.TDBCBudgetCode_1.MaxLength = 32767
        Me.TDBCBudgetCode_1.MouseCursor = System.Windows.Forms.Cursors.Default
        Me.TDBCBudgetCode_1.Name = "TDBCBudgetCode_1"
        Me.TDBCBudgetCode_1.PropBag = resources.GetString("TDBCBudgetCode_1.PropBag")
        Me.TDBCBudgetCode_1.RowDivider.Style = C1.Win.C1List.LineStyleEnum.None
        Me.TDBCBudgetCode_1.RowSubDividerColor = System.Drawing.Color.DarkGray
        Me.TDBCBudgetCode_1.Size = New System.Drawing.Size(160, 27)
        Me.TDBCBudgetCode_1.TabIndex = 24
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Location = New System.Drawing.Point(1062, 75)
        Me.Label7.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(31, 20)
        Me.Label7.TabIndex = 23
        Me.Label7.Text = "12."
        '
        'TDBCBudgetCode_12
        '
        Me.TDBCBudgetCode_12.AddItemSeparator = Global.Microsoft.VisualBasic.ChrW(59)
        Me.TDBCBudgetCode_12.Caption = ""
        Me.TDBCBudgetCode_12.CaptionHeight = 17
        Me.TDBCBudgetCode_12.CharacterCasing = System.Windows.Forms.CharacterCasing.Normal
        Me.TDBCBudgetCode_12.ColumnCaptionHeight = 17
        Me.TDBCBudgetCode_12.ColumnFooterHeight = 17
        Me.TDBCBudgetCode_12.DeadAreaBackColor = System.Drawing.Color.Empty
        Me.TDBCBudgetCode_12.EditorBackColor = System.Drawing.SystemColors.Window
        Me.TDBCBudgetCode_12.EditorFont = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TDBCBudgetCode_12.EditorForeColor = System.Drawing.SystemColors.WindowText
        Me.TDBCBudgetCode_12.Images.Add(CType(resources.GetObject("TDBCBudgetCode_12.Images"), System.Drawing.Image))
        Me.TDBCBudgetCode_12.ItemHeight = 15
        Me.TDBCBudgetCode_12.Location = New System.Drawing.Point(1095, 71)
        Me.TDBCBudgetCode_12.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.TDBCBudgetCode_12.MatchEntryTimeout = CType(2000, Long)
        Me.TDBCBudgetCode_12.MaxDropDownItems = CType(5, Short)
        Me.TDBCBudgetCode_12.MaxLength = 32767
        Me.TDBCBudgetCode_12.MouseCursor = System.Windows.Forms.Cursors.Default
        Me.TDBCBudgetCode_12.Name = "TDBCBudgetCode_12"
        Me.TDBCBudgetCode_12.PropBag = resources.GetString("TDBCBudgetCode_12.PropBag")
        Me.TDBCBudgetCode_12.RowDivider.Style = C1.Win.C1List.LineStyleEnum.None
        Me.TDBCBudgetCode_12.RowSubDividerColor = System.Drawing.Color.DarkGray
        Me.TDBCBudgetCode_12.Size = New System.Drawing.Size(160, 27)
        Me.TDBCBudgetCode_12.TabIndex = 22
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Location = New System.Drawing.Point(855, 75)
        Me.Label8.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(31, 20)
        Me.Label8.TabIndex = 21
        Me.Label8.Text = "11."
        '
        'TDBCBudgetCode_11
        '
        Me.TDBCBudgetCode_11.AddItemSeparator = Global.Microsoft.VisualBasic.ChrW(59)
        Me.TDBCBudgetCode_11.Caption = ""
        Me.TDBCBudgetCode_11.CaptionHeight = 17
        Me.TDBCBudgetCode_11.CharacterCasing = System.Windows.Forms.CharacterCasing.Normal
        Me.TDBCBudgetCode_11.ColumnCaptionHeight = 17
        Me.TDBCBudgetCode_11.ColumnFooterHeight = 17
        Me.TDBCBudgetCode_11.DeadAreaBackColor = System.Drawing.Color.Empty
        Me.TDBCBudgetCode_11.EditorBackColor = System.Drawing.SystemColors.Window
        Me.TDBCBudgetCode_11.EditorFont = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TDBCBudgetCode_11.EditorForeColor = System.Drawing.SystemColors.WindowText
        Me.TDBCBudgetCode_11.Images.Add(CType(resources.GetObject("TDBCBudgetCode_11.Images"), System.Drawing.Image))
        Me.TDBCBudgetCode_11.ItemHeight = 15
        Me.TDBCBudgetCode_11.Location = New System.Drawing.Point(888, 71)
        Me.TDBCBudgetCode_11.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.TDBCBudgetCode_11.MatchEntryTimeout = CType(2000, Long)
        Me.TDBCBudgetCode_11.MaxDropDownItems = CType(5, Short)
        Me.TDBCBudgetCode_11.MaxLength = 32767
        Me.TDBCBudgetCode_11.MouseCursor = System.Windows.Forms.Cursors.Default
        Me.TDBCBudgetCode_11.Name = "TDBCBudgetCode_11"
        Me.TDBCBudgetCode_11.PropBag = resources.GetString("TDBCBudgetCode_11.PropBag")
        Me.TDBCBudgetCode_11.RowDivider.Style = C1.Win.C1List.LineStyleEnum.None
        Me.TDBCBudgetCode_11.RowSubDividerColor = System.Drawing.Color.DarkGray
        Me.TDBCBudgetCode_11.Size = New System.Drawing.Size(160, 27)
        Me.TDBCBudgetCode_11.TabIndex = 20
        '
        'Label9
        '
        Me.Label9.AutoSize = True
        Me.Label9.Location = New System.Drawing.Point(650, 75)
        Me.Label9.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(31, 20)
        Me.Label9.TabIndex = 19
        Me.Label9.Text = "10."
        '
        'TDBCBudgetCode_10
        '
        Me.TDBCBudgetCode_10.AddItemSeparator = Global.Microsoft.VisualBasic.ChrW(59)
        Me.TDBCBudgetCode_10.Caption = ""
        Me.TDBCBudgetCode_10.CaptionHeight = 17
        Me.TDBCBudgetCode_10.CharacterCasing = System.Windows.Forms.CharacterCasing.Normal
        Me.TDBCBudgetCode_10.ColumnCaptionHeight = 17
        Me.TDBCBudgetCode_10.ColumnFooterHeight = 17
        Me.TDBCBudgetCode_10.DeadAreaBackColor = System.Drawing.Color.Empty
        Me.TDBCBudgetCode_10.EditorBackColor = System.Drawing.SystemColors.Window
        Me.TDBCBudgetCode_10.EditorFont = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TDBCBudgetCode_10.EditorForeColor = System.Drawing.SystemColors.WindowText
        Me.TDBCBudgetCode_10.Images.Add(CType(resources.GetObject("TDBCBudgetCode_10.Images"), System.Drawing.Image))
        Me.TDBCBudgetCode_10.ItemHeight = 15
        Me.TDBCBudgetCode_10.Location = New System.Drawing.Point(682, 71)
        Me.TDBCBudgetCode_10.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.TDBCBudgetCode_10.MatchEntryTimeout = CType(2000, Long)
        Me.TDBCBudgetCode_10.MaxDropDownItems = CType(5, Short)
        Me.TDBCBudgetCode_10.MaxLength = 32767
        Me.TDBCBudgetCode_10.MouseCursor = System.Windows.Forms.Cursors.Default
        Me.TDBCBudgetCode_10.Name = "TDBCBudgetCode_10"
        Me.TDBCBudgetCode_10.PropBag = resources.GetString("TDBCBudgetCode_10.PropBag")
        Me.TDBCBudgetCode_10.RowDivider.Style = C1.Win.C1List.LineStyleEnum.None
        Me.TDBCBudgetCode_10.RowSubDividerColor = System.Drawing.Color.DarkGray
        Me.TDBCBudgetCode_10.Size = New System.Drawing.Size(160, 27)
        Me.TDBCBudgetCode_10.TabIndex = 18
        '
        'Label10
        '
        Me.Label10.AutoSize = True
        Me.Label10.Location = New System.Drawing.Point(447, 75)
        Me.Label10.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(22, 20)
        Me.Label10.TabIndex = 17
        Me.Label10.Text = "9."
        '
        'TDBCBudgetCode_9
        '
        Me.TDBCBudgetCode_9.AddItemSeparator = Global.Microsoft.VisualBasic.ChrW(59)
        Me.TDBCBudgetCode_9.Caption = ""
        Me.TDBCBudgetCode_9.CaptionHeight = 17
        Me.TDBCBudgetCode_9.CharacterCasing = System.Windows.Forms.CharacterCasing.Normal
        Me.TDBCBudgetCode_9.ColumnCaptionHeight = 17
        Me.TDBCBudgetCode_9.ColumnFooterHeight = 17
        Me.TDBCBudgetCode_9.DeadAreaBackColor = System.Drawing.Color.Empty
        Me.TDBCBudgetCode_9.EditorBackColor = System.Drawing.SystemColors.Window
        Me.TDBCBudgetCode_9.EditorFont = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TDBCBudgetCode_9.EditorForeColor = System.Drawing.SystemColors.WindowText
        Me.TDBCBudgetCode_9.Images.Add(CType(resources.GetObject("TDBCBudgetCode_9.Images"), System.Drawing.Image))
        Me.TDBCBudgetCode_9.ItemHeight = 15
        Me.TDBCBudgetCode_9.Location = New System.Drawing.Point(480, 71)
        Me.TDBCBudgetCode_9.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.TDBCBudgetCode_9.MatchEntryTimeout = CType(2000, Long)
        Me.TDBCBudgetCode_9.MaxDropDownItems = CType(5, Short)
        Me.TDBCBudgetCode_9.MaxLength = 32767
        Me.TDBCBudgetCode_9.MouseCursor = System.Windows.Forms.Cursors.Default
        Me.TDBCBudgetCode_9.Name = "TDBCBudgetCode_9"
        Me.TDBCBudgetCode_9.PropBag = resources.GetString("TDBCBudgetCode_9.PropBag")
        Me.TDBCBudgetCode_9.RowDivider.Style = C1.Win.C1List.LineStyleEnum.None
        Me.TDBCBudgetCode_9.RowSubDividerColor = System.Drawing.Color.DarkGray
        Me.TDBCBudgetCode_9.Size = New System.Drawing.Size(160, 27)
        Me.TDBCBudgetCode_9.TabIndex = 16
        '
        'Label11
        '
        Me.Label11.AutoSize = True
        Me.Label11.Location = New System.Drawing.Point(238, 75)
        Me.Label11.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(22, 20)
        Me.Label11.TabIndex = 15
        Me.Label11.Text = "8."
        '
        'TDBCBudgetCode_8
        '
        Me.TDBCBudgetCode_8.AddItemSeparator = Global.Microsoft.VisualBasic.ChrW(59)
        Me.TDBCBudgetCode_8.Caption = ""
        Me.TDBCBudgetCode_8.CaptionHeight = 17
        Me.TDBCBudgetCode_8.CharacterCasing = System.Windows.Forms.CharacterCasing.Normal
        Me.TDBCBudgetCode_8.ColumnCaptionHeight = 17
        Me.TDBCBudgetCode_8.ColumnFooterHeight = 17
        Me.TDBCBudgetCode_8.DeadAreaBackColor = System.Drawing.Color.Empty
        Me.TDBCBudgetCode_8.EditorBackColor = System.Drawing.SystemColors.Window
        Me.TDBCBudgetCode_8.EditorFont = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TDBCBudgetCode_8.EditorForeColor = System.Drawing.SystemColors.WindowText
        Me.TDBCBudgetCode_8.Images.Add(CType(resources.GetObject("TDBCBudgetCode_8.Images"), System.Drawing.Image))
        Me.TDBCBudgetCode_8.ItemHeight = 15
        Me.TDBCBudgetCode_8.Location = New System.Drawing.Point(272, 71)
        Me.TDBCBudgetCode_8.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.TDBCBudgetCode_8.MatchEntryTimeout = CType(2000, Long)
        Me.TDBCBudgetCode_8.MaxDropDownItems = CType(5, Short)
        Me.TDBCBudgetCode_8.MaxLength = 32767
        Me.TDBCBudgetCode_8.MouseCursor = System.Windows.Forms.Cursors.Default
        Me.TDBCBudgetCode_8.Name = "TDBCBudgetCode_8"
        Me.TDBCBudgetCode_8.PropBag = resources.GetString("TDBCBudgetCode_8.PropBag")
        Me.TDBCBudgetCode_8.RowDivider.Style = C1.Win.C1List.LineStyleEnum.None
        Me.TDBCBudgetCode_8.RowSubDividerColor = System.Drawing.Color.DarkGray
        Me.TDBCBudgetCode_8.Size = New System.Drawing.Size(160, 27)
        Me.TDBCBudgetCode_8.TabIndex = 14
        '
        'Label12
        '
        Me.Label12.AutoSize = True
        Me.Label12.Location = New System.Drawing.Point(33, 75)
        Me.Label12.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(22, 20)
        Me.Label12.TabIndex = 13
        Me.Label12.Text = "7."
        '
        'TDBCBudgetCode_7
        '
        Me.TDBCBudgetCode_7.AddItemSeparator = Global.Microsoft.VisualBasic.ChrW(59)
        Me.TDBCBudgetCode_7.Caption = ""
        Me.TDBCBudgetCode_7.CaptionHeight = 17
        Me.TDBCBudgetCode_7.CharacterCasing = System.Windows.Forms.CharacterCasing.Normal
        Me.TDBCBudgetCode_7.ColumnCaptionHeight = 17
        Me.TDBCBudgetCode_7.ColumnFooterHeight = 17
        Me.TDBCBudgetCode_7.DeadAreaBackColor = System.Drawing.Color.Empty
        Me.TDBCBudgetCode_7.EditorBackColor = System.Drawing.SystemColors.Window
        Me.TDBCBudgetCode_7.EditorFont = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TDBCBudgetCode_7.EditorForeColor = System.Drawing.SystemColors.WindowText
        Me.TDBCBudgetCode_7.Images.Add(CType(resources.GetObject("TDBCBudgetCode_7.Images"), System.Drawing.Image))
        Me.TDBCBudgetCode_7.ItemHeight = 15
        Me.TDBCBudgetCode_7.Location = New System.Drawing.Point(66, 71)
        Me.TDBCBudgetCode_7.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.TDBCBudgetCode_7.MatchEntryTimeout = CType(2000, Long)
        Me.TDBCBudgetCode_7.MaxDropDownItems = CType(5, Short)
        Me.TDBCBudgetCode_7.MaxLength = 32767
        Me.TDBCBudgetCode_7.MouseCursor = System.Windows.Forms.Cursors.Default
        Me.TDBCBudgetCode_7.Name = "TDBCBudgetCode_7"
        Me.TDBCBudgetCode_7.PropBag = resources.GetString("TDBCBudgetCode_7.PropBag")
        Me.TDBCBudgetCode_7.RowDivider.Style = C1.Win.C1List.LineStyleEnum.None
        Me.TDBCBudgetCode_7.RowSubDividerColor = System.Drawing.Color.DarkGray
        Me.TDBCBudgetCode_7.Size = New System.Drawing.Size(160, 27)
        Me.TDBCBudgetCode_7.TabIndex = 12
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(1062, 34)
        Me.Label6.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(22, 20)
        Me.Label6.TabIndex = 11
        Me.Label6.Text = "6."
        '
        'TDBCBudgetCode_6
        '
        Me.TDBCBudgetCode_6.AddItemSeparator = Global.Microsoft.VisualBasic.ChrW(59)
        Me.TDBCBudgetCode_6.Caption = ""
        Me.TDBCBudgetCode_6.CaptionHeight = 17
        Me.TDBCBudgetCode_6.CharacterCasing = System.Windows.Forms.CharacterCasing.Normal
        Me.TDBCBudgetCode_6.ColumnCaptionHeight = 17
        Me.TDBCBudgetCode_6.ColumnFooterHeight = 17
        Me.TDBCBudgetCode_6.DeadAreaBackColor = System.Drawing.Color.Empty
        Me.TDBCBudgetCode_6.EditorBackColor = System.Drawing.SystemColors.Window
        Me.TDBCBudgetCode_6.EditorFont = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TDBCBudgetCode_6.EditorForeColor = System.Drawing.SystemColors.WindowText
        Me.TDBCBudgetCode_6.Images.Add(CType(resources.GetObject("TDBCBudgetCode_6.Images"), System.Drawing.Image))
        Me.TDBCBudgetCode_6.ItemHeight = 15
        Me.TDBCBudgetCode_6.Location = New System.Drawing.Point(1095, 29)
        Me.TDBCBudgetCode_6.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.TDBCBudgetCode_6.MatchEntryTimeout = CType(2000, Long)
        Me.TDBCBudgetCode_6.MaxDropDownItems = CType(5, Short)
        Me.TDBCBudgetCode_6.MaxLength = 32767
        Me.TDBCBudgetCode_6.MouseCursor = System.Windows.Forms.Cursors.Default
        Me.TDBCBudgetCode_6.Name = "TDBCBudgetCode_6"
        Me.TDBCBudgetCode_6.PropBag = resources.GetString("TDBCBudgetCode_6.PropBag")
        Me.TDBCBudgetCode_6.RowDivider.Style = C1.Win.C1List.LineStyleEnum.None
        Me.TDBCBudgetCode_6.RowSubDividerColor = System.Drawing.Color.DarkGray
        Me.TDBCBudgetCode_6.Size = New System.Drawing.Size(160, 27)
        Me.TDBCBudgetCode_6.TabIndex = 10
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(855, 34)
        Me.Label5.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(22, 20)
        Me.Label5.TabIndex = 9
        Me.Label5.Text = "5."
        '
        'TDBCBudgetCode_5
        '
        Me.TDBCBudgetCode_5.AddItemSeparator = Global.Microsoft.VisualBasic.ChrW(59)
        Me.TDBCBudgetCode_5.Caption = ""
        Me.TDBCBudgetCode_5.CaptionHeight = 17
        Me.TDBCBudgetCode_5.CharacterCasing = System.Windows.Forms.CharacterCasing.Normal
        Me.TDBCBudgetCode_5.ColumnCaptionHeight = 17
        Me.TDBCBudgetCode_5.ColumnFooterHeight = 17
        Me.TDBCBudgetCode_5.DeadAreaBackColor = System.Drawing.Color.Empty
        Me.TDBCBudgetCode_5.EditorBackColor = System.Drawing.SystemColors.Window
        Me.TDBCBudgetCode_5.EditorFont = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TDBCBudgetCode_5.EditorForeColor = System.Drawing.SystemColors.WindowText
        Me.TDBCBudgetCode_5.Images.Add(CType(resources.GetObject("TDBCBudgetCode_5.Images"), System.Drawing.Image))
        Me.TDBCBudgetCode_5.ItemHeight = 15
        Me.TDBCBudgetCode_5.Location = New System.Drawing.Point(888, 29)
        Me.TDBCBudgetCode_5.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.TDBCBudgetCode_5.MatchEntryTimeout = CType(2000, Long)
        Me.TDBCBudgetCode_5.MaxDropDownItems = CType(5, Short)
        Me.TDBCBudgetCode_5.MaxLength = 32767
        Me.TDBCBudgetCode_5.MouseCursor = System.Windows.Forms.Cursors.Default
        Me.TDBCBudgetCode_5.Name = "TDBCBudgetCode_5"
        Me.TDBCBudgetCode_5.PropBag = resources.GetString("TDBCBudgetCode_5.PropBag")
        Me.TDBCBudgetCode_5.RowDivider.Style = C1.Win.C1List.LineStyleEnum.None
        Me.TDBCBudgetCode_5.RowSubDividerColor = System.Drawing.Color.DarkGray
        Me.TDBCBudgetCode_5.Size = New System.Drawing.Size(160, 27)
        Me.TDBCBudgetCode_5.TabIndex = 8
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(650, 34)
        Me.Label4.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(22, 20)
        Me.Label4.TabIndex = 7
        Me.Label4.Text = "4."
        '
        'TDBCBudgetCode_4
        '
        Me.TDBCBudgetCode_4.AddItemSeparator = Global.Microsoft.VisualBasic.ChrW(59)
        Me.TDBCBudgetCode_4.Caption = ""
        Me.TDBCBudgetCode_4.CaptionHeight = 17
        Me.TDBCBudgetCode_4.CharacterCasing = System.Windows.Forms.CharacterCasing.Normal
        Me.TDBCBudgetCode_4.ColumnCaptionHeight = 17
        Me.TDBCBudgetCode_4.ColumnFooterHeight = 17
        Me.TDBCBudgetCode_4.DeadAreaBackColor = System.Drawing.Color.Empty
        Me.TDBCBudgetCode_4.EditorBackColor = System.Drawing.SystemColors.Window
        Me.TDBCBudgetCode_4.EditorFont = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TDBCBudgetCode_4.EditorForeColor = System.Drawing.SystemColors.WindowText
        Me.TDBCBudgetCode_4.Images.Add(CType(resources.GetObject("TDBCBudgetCode_4.Images"), System.Drawing.Image))
        Me.TDBCBudgetCode_4.ItemHeight = 15
        Me.TDBCBudgetCode_4.Location = New System.Drawing.Point(682, 29)
        Me.TDBCBudgetCode_4.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.TDBCBudgetCode_4.MatchEntryTimeout = CType(2000, Long)
        Me.TDBCBudgetCode_4.MaxDropDownItems = CType(5, Short)
        Me.TDBCBudgetCode_4.MaxLength = 32767
        Me.TDBCBudgetCode_4.MouseCursor = System.Windows.Forms.Cursors.Default
        Me.TDBCBudgetCode_4.Name = "TDBCBudgetCode_4"
        Me.TDBCBudgetCode_4.PropBag = resources.GetString("TDBCBudgetCode_4.PropBag")
        Me.TDBCBudgetCode_4.RowDivider.Style = C1.Win.C1List.LineStyleEnum.None
        Me.TDBCBudgetCode_4.RowSubDividerColor = System.Drawing.Color.DarkGray
        Me.TDBCBudgetCode_4.Size = New System.Drawing.Size(160, 27)
        Me.TDBCBudgetCode_4.TabIndex = 6
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(447, 34)
        Me.Label3.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(22, 20)
        Me.Label3.TabIndex = 5
        Me.Label3.Text = "3."
        '
        'TDBCBudgetCode_3
        '
        Me.TDBCBudgetCode_3.AddItemSeparator = Global.Microsoft.VisualBasic.ChrW(59)
        Me.TDBCBudgetCode_3.Caption = ""
        Me.TDBCBudgetCode_3.CaptionHeight = 17
        Me.TDBCBudgetCode_3.CharacterCasing = System.Windows.Forms.CharacterCasing.Normal
        Me.TDBCBudgetCode_3.ColumnCaptionHeight = 17
        Me.TDBCBudgetCode_3.ColumnFooterHeight = 17
        Me.TDBCBudgetCode_3.DeadAreaBackColor = System.Drawing.Color.Empty
        Me.TDBCBudgetCode_3.EditorBackColor = System.Drawing.SystemColors.Window
        Me.TDBCBudgetCode_3.EditorFont = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TDBCBudgetCode_3.EditorForeColor = System.Drawing.SystemColors.WindowText
        Me.TDBCBudgetCode_3.Images.Add(CType(resources.GetObject("TDBCBudgetCode_3.Images"), System.Drawing.Image))
        Me.TDBCBudgetCode_3.ItemHeight = 15
        Me.TDBCBudgetCode_3.Location = New System.Drawing.Point(480, 29)
        Me.TDBCBudgetCode_3.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.TDBCBudgetCode_3.MatchEntryTimeout = CType(2000, Long)
        Me.TDBCBudgetCode_3.MaxDropDownItems = CType(5, Short)
        Me.TDBCBudgetCode_3.MaxLength = 32767
        Me.TDBCBudgetCode_3.MouseCursor = System.Windows.Forms.Cursors.Default
        Me.TDBCBudgetCode_3.Name = "TDBCBudgetCode_3"
        Me.TDBCBudgetCode_3.PropBag = resources.GetString("TDBCBudgetCode_3.PropBag")
        Me.TDBCBudgetCode_3.RowDivider.Style = C1.Win.C1List.LineStyleEnum.None
        Me.TDBCBudgetCode_3.RowSubDividerColor = System.Drawing.Color.DarkGray
        Me.TDBCBudgetCode_3.Size = New System.Drawing.Size(160, 27)
        Me.TDBCBudgetCode_3.TabIndex = 4
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(238, 34)
        Me.Label2.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(22, 20)
        Me.Label2.TabIndex = 3
        Me.Label2.Text = "2."
        '
        'TDBCBudgetCode_2
        '
        Me.TDBCBudgetCode_2.AddItemSeparator = Global.Microsoft.VisualBasic.ChrW(59)
        Me.TDBCBudgetCode_2.Caption = ""
        Me.TDBCBudgetCode_2.CaptionHeight = 17
        Me.TDBCBudgetCode_2.CharacterCasing = System.Windows.Forms.CharacterCasing.Normal
        Me.TDBCBudgetCode_2.ColumnCaptionHeight = 17
        Me.TDBCBudgetCode_2.ColumnFooterHeight = 17
        Me.TDBCBudgetCode_2.DeadAreaBackColor = System.Drawing.Color.Empty
        Me.TDBCBudgetCode_2.EditorBackColor = System.Drawing.SystemColors.Window
        Me.TDBCBudgetCode_2.EditorFont = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TDBCBudgetCode_2.EditorForeColor = System.Drawing.SystemColors.WindowText
        Me.TDBCBudgetCode_2.Images.Add(CType(resources.GetObject("TDBCBudgetCode_2.Images"), System.Drawing.Image))
        Me.TDBCBudgetCode_2.ItemHeight = 15
        Me.TDBCBudgetCode_2.Location = New System.Drawing.Point(272, 29)
        Me.TDBCBudgetCode_2.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.TDBCBudgetCode_2.MatchEntryTimeout = CType(2000, Long)
        Me.TDBCBudgetCode_2.MaxDropDownItems = CType(5, Short)
        Me.TDBCBudgetCode_2.MaxLength = 32767
        Me.TDBCBudgetCode_2.MouseCursor = System.Windows.Forms.Cursors.Default
        Me.TDBCBudgetCode_2.Name = "TDBCBudgetCode_2"
        Me.TDBCBudgetCode_2.PropBag = resources.GetString("TDBCBudgetCode_2.PropBag")
        Me.TDBCBudgetCode_2.RowDivider.Style = C1.Win.C1List.LineStyleEnum.None
        Me.TDBCBudgetCode_2.RowSubDividerColor = System.Drawing.Color.DarkGray
        Me.TDBCBudgetCode_2.Size = New System.Drawing.Size(160, 27)
        Me.TDBCBudgetCode_2.TabIndex = 2
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(33, 34)
        Me.Label1.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(22, 20)
        Me.Label1.TabIndex = 1
        Me.Label1.Text = "1."
        '
        'fraOptions
        '
        Me.fraOptions.Controls.Add(Me.chkTurnCalcOff)
        Me.fraOptions.Controls.Add(Me.chkPCSWithNoBudgets)
        Me.fraOptions.Controls.Add(Me.chkUsePCsOnSpreadsheet)
        Me.fraOptions.Controls.Add(Me.Label13)
        Me.fraOptions.Controls.Add(Me.TDBCPeriodNumber)
        Me.fraOptions.Controls.Add(Me.frmBudgetCodes)
        Me.fraOptions.Location = New System.Drawing.Point(16, 55)
        Me.fraOptions.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.fraOptions.Name = "fraOptions"
        Me.fraOptions.Padding = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.fraOptions.Size = New System.Drawing.Size(1310, 346)
        Me.fraOptions.TabIndex = 58
        Me.fraOptions.TabStop = False
        '
        'chkTurnCalcOff
        '
        Me.chkTurnCalcOff.AutoSize = True
        Me.chkTurnCalcOff.Location = New System.Drawing.Point(46, 294)
        Me.chkTurnCalcOff.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.chkTurnCalcOff.Name = "chkTurnCalcOff"
        Me.chkTurnCalcOff.Size = New System.Drawing.Size(662, 24)
        Me.chkTurnCalcOff.TabIndex = 62
        Me.chkTurnCalcOff.Text = "Turn off and on automatic calculation either side of download? (Speeds up the down" & _
    "load)"
        Me.chkTurnCalcOff.UseVisualStyleBackColor = True
        '
        'chkPCSWithNoBudgets
        '
        Me.chkPCSWithNoBudgets.AutoSize = True
        Me.chkPCSWithNoBudgets.Location = New System.Drawing.Point(46, 258)
        Me.chkPCSWithNoBudgets.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.chkPCSWithNoBudgets.Name = "chkPCSWithNoBudgets"
        Me.chkPCSWithNoBudgets.Size = New System.Drawing.Size(953, 24)
        Me.chkPCSWithNoBudgets.TabIndex = 61
        Me.chkPCSWithNoBudgets.Text = "Download actuals for posting code details without budgets or only those with a bud" & _
    "get already set up for the entered budget code?"
        Me.chkPCSWithNoBudgets.UseVisualStyleBackColor = True
        '
        'chkUsePCsOnSpreadsheet
        '
        Me.chkUsePCsOnSpreadsheet.AutoSize = True
        Me.chkUsePCsOnSpreadsheet.Location = New System.Drawing.Point(46, 223)
        Me.chkUsePCsOnSpreadsheet.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.chkUsePCsOnSpreadsheet.Name = "chkUsePCsOnSpreadsheet"
        Me.chkUsePCsOnSpreadsheet.Size = New System.Drawing.Size(792, 24)
        Me.chkUsePCsOnSpreadsheet.TabIndex = 60
        Me.chkUsePCsOnSpreadsheet.Text = "Use posting codes already entered on spreadsheet in nominal_code range (or downlo" & _
    "ad range from Sage)?"
        Me.chkUsePCsOnSpreadsheet.UseVisualStyleBackColor = True
        '
        'Label13
        '
        Me.Label13.AutoSize = True
        Me.Label13.Location = New System.Drawing.Point(42, 174)
        Me.Label13.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(276, 20)
        Me.Label13.TabIndex = 59
        Me.Label13.Text = "Period number to use for YTD Figures"
        '
        'TDBCPeriodNumber
        '
        Me.TDBCPeriodNumber.AddItemSeparator = Global.Microsoft.VisualBasic.ChrW(59)
        Me.TDBCPeriodNumber.Caption = ""
        Me.TDBCPeriodNumber.CaptionHeight = 17
        Me.TDBCPeriodNumber.CharacterCasing = System.Windows.Forms.CharacterCasing.Normal
        Me.TDBCPeriodNumber.ColumnCaptionHeight = 17
        Me.TDBCPeriodNumber.ColumnFooterHeight = 17
        Me.TDBCPeriodNumber.DeadAreaBackColor = System.Drawing.Color.Empty
        Me.TDBCPeriodNumber.EditorBackColor = System.Drawing.SystemColors.Window
        Me.TDBCPeriodNumber.EditorFont = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TDBCPeriodNumber.EditorForeColor = System.Drawing.SystemColors.WindowText
        Me.TDBCPeriodNumber.Images.Add(CType(resources.GetObject("TDBCPeriodNumber.Images"), System.Drawing.Image))
        Me.TDBCPeriodNumber.ItemHeight = 15
        Me.TDBCPeriodNumber.Location = New System.Drawing.Point(338, 169)
        Me.TDBCPeriodNumber.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.TDBCPeriodNumber.MatchEntryTimeout = CType(2000, Long)
        Me.TDBCPeriodNumber.MaxDropDownItems = CType(5, Short)
        Me.TDBCPeriodNumber.MaxLength = 32767
        Me.TDBCPeriodNumber.MouseCursor = System.Windows.Forms.Cursors.Default
        Me.TDBCPeriodNumber.Name = "TDBCPeriodNumber"
        Me.TDBCPeriodNumber.PropBag = resources.GetString("TDBCPeriodNumber.PropBag")
        Me.TDBCPeriodNumber.RowDivider.Style = C1.Win.C1List.LineStyleEnum.None
        Me.TDBCPeriodNumber.RowSubDividerColor = System.Drawing.Color.DarkGray
        Me.TDBCPeriodNumber.Size = New System.Drawing.Size(126, 27)
        Me.TDBCPeriodNumber.TabIndex = 58
        '
        'fraRanges
        '
        Me.fraRanges.Controls.Add(Me.GroupBox7)
        Me.fraRanges.Controls.Add(Me.fraConditions)
        Me.fraRanges.Controls.Add(Me.fraCostCentreRanges)
        Me.fraRanges.Controls.Add(Me.fraNominalCodeRanges)
        Me.fraRanges.Location = New System.Drawing.Point(16, 411)
        Me.fraRanges.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.fraRanges.Name = "fraRanges"
        Me.fraRanges.Padding = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.fraRanges.Size = New System.Drawing.Size(1310, 343)
        Me.fraRanges.TabIndex = 59
        Me.fraRanges.TabStop = False
        Me.fraRanges.Text = "Ranges"
        '
        'GroupBox7
        '
        Me.GroupBox7.Controls.Add(Me.cmdClearAllConditions)
        Me.GroupBox7.Controls.Add(Me.TDBLType)
        Me.GroupBox7.Location = New System.Drawing.Point(939, 166)
        Me.GroupBox7.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.GroupBox7.Name = "GroupBox7"
        Me.GroupBox7.Padding = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.GroupBox7.Size = New System.Drawing.Size(362, 162)
        Me.GroupBox7.TabIndex = 3
        Me.GroupBox7.TabStop = False
        '
        'cmdClearAllConditions
        '
        Me.cmdClearAllConditions.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdClearAllConditions.BackColor = System.Drawing.SystemColors.Control
        Me.cmdClearAllConditions.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdClearAllConditions.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdClearAllConditions.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdClearAllConditions.Location = New System.Drawing.Point(250, 109)
        Me.cmdClearAllConditions.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.cmdClearAllConditions.Name = "cmdClearAllConditions"
        Me.cmdClearAllConditions.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdClearAllConditions.Size = New System.Drawing.Size(102, 40)
        Me.cmdClearAllConditions.TabIndex = 6
        Me.cmdClearAllConditions.Text = "&Clear All"
        Me.cmdClearAllConditions.UseVisualStyleBackColor = False
        '
        'TDBLType
        '
        '
        '
        '
        Me.TDBLType.PreviewInfo.Location = New System.Drawing.Point(0, 0)
        Me.TDBLType.PreviewInfo.Size = New System.Drawing.Size(0, 0)
        Me.TDBLType.PreviewInfo.ZoomFactor = 75.0R
        Me.TDBLType.PrintInfo.PageSettings = CType(resources.GetObject("TDBLType.PrintInfo.PageSettings"), System.Drawing.Printing.PageSettings)
        Me.TDBLType.AddItemSeparator = Global.Microsoft.VisualBasic.ChrW(59)
        Me.TDBLType.Caption = ""
        Me.TDBLType.CaptionHeight = 17
        Me.TDBLType.ColumnCaptionHeight = 17
        Me.TDBLType.ColumnFooterHeight = 17
        Me.TDBLType.DeadAreaBackColor = System.Drawing.Color.White
        Me.TDBLType.Images.Add(CType(resources.GetObject("TDBLType.Images"), System.Drawing.Image))
        Me.TDBLType.ItemHeight = 15
        Me.TDBLType.Location = New System.Drawing.Point(21, 29)
        Me.TDBLType.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.TDBLType.MatchEntryTimeout = CType(2000, Long)
        Me.TDBLType.Name = "TDBLType"
        Me.TDBLType.PropBag = resources.GetString("TDBLType.PropBag")
        Me.TDBLType.RowDivider.Style = C1.Win.C1List.LineStyleEnum.None
        Me.TDBLType.RowSubDividerColor = System.Drawing.Color.DarkGray
        Me.TDBLType.ShowHeaderCheckBox = False
        Me.TDBLType.Size = New System.Drawing.Size(192, 121)
        Me.TDBLType.TabIndex = 0
        '
        'fraConditions
        '
        Me.fraConditions.Controls.Add(Me.TDBNCondValue2)
        Me.fraConditions.Controls.Add(Me.TDBNCondValue1)
        Me.fraConditions.Controls.Add(Me.TDBNCondValue0)
        Me.fraConditions.Controls.Add(Me.TDBCCondition2)
        Me.fraConditions.Controls.Add(Me.TDBCField2)
        Me.fraConditions.Controls.Add(Me.TDBCCondition1)
        Me.fraConditions.Controls.Add(Me.TDBCCondition0)
        Me.fraConditions.Controls.Add(Me.TDBCField1)
        Me.fraConditions.Controls.Add(Me.TDBCField0)
        Me.fraConditions.Location = New System.Drawing.Point(18, 166)
        Me.fraConditions.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.fraConditions.Name = "fraConditions"
        Me.fraConditions.Padding = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.fraConditions.Size = New System.Drawing.Size(912, 162)
        Me.fraConditions.TabIndex = 2
        Me.fraConditions.TabStop = False
        '
        'TDBNCondValue2
        '
        Me.TDBNCondValue2.ImagePadding = New System.Windows.Forms.Padding(0)
        Me.TDBNCondValue2.Location = New System.Drawing.Point(714, 109)
        Me.TDBNCondValue2.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.TDBNCondValue2.Name = "TDBNCondValue2"
        Me.TDBNCondValue2.Size = New System.Drawing.Size(189, 24)
        Me.TDBNCondValue2.TabIndex = 28
        Me.TDBNCondValue2.Tag = Nothing
        '
        'TDBNCondValue1
        '
        Me.TDBNCondValue1.ImagePadding = New System.Windows.Forms.Padding(0)
        Me.TDBNCondValue1.Location = New System.Drawing.Point(714, 69)
        Me.TDBNCondValue1.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.TDBNCondValue1.Name = "TDBNCondValue1"
        Me.TDBNCondValue1.Size = New System.Drawing.Size(189, 24)
        Me.TDBNCondValue1.TabIndex = 27
        Me.TDBNCondValue1.Tag = Nothing
        '
        'TDBNCondValue0
        '
        Me.TDBNCondValue0.ImagePadding = New System.Windows.Forms.Padding(0)
        Me.TDBNCondValue0.Location = New System.Drawing.Point(714, 31)
        Me.TDBNCondValue0.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.TDBNCondValue0.Name = "TDBNCondValue0"
        Me.TDBNCondValue0.Size = New System.Drawing.Size(189, 24)
        Me.TDBNCondValue0.TabIndex = 26
        Me.TDBNCondValue0.Tag = Nothing
        '
        'TDBCCondition2
        '
        Me.TDBCCondition2.AddItemSeparator = Global.Microsoft.VisualBasic.ChrW(59)
        Me.TDBCCondition2.Caption = ""
        Me.TDBCCondition2.CaptionHeight = 17
        Me.TDBCCondition2.CharacterCasing = System.Windows.Forms.CharacterCasing.Normal
        Me.TDBCCondition2.ColumnCaptionHeight = 17
        Me.TDBCCondition2.ColumnFooterHeight = 17
        Me.TDBCCondition2.DeadAreaBackColor = System.Drawing.Color.Empty
        Me.TDBCCondition2.EditorBackColor = System.Drawing.SystemColors.Window
        Me.TDBCCondition2.EditorFont = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TDBCCondition2.EditorForeColor = System.Drawing.SystemColors.WindowText
        Me.TDBCCondition2.Images.Add(CType(resources.GetObject("TDBCCondition2.Images"), System.Drawing.Image))
        Me.TDBCCondition2.ItemHeight = 15
        Me.TDBCCondition2.Location = New System.Drawing.Point(525, 112)
        Me.TDBCCondition2.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.TDBCCondition2.MatchEntryTimeout = CType(2000, Long)
        Me.TDBCCondition2.MaxDropDownItems = CType(5, Short)
        Me.TDBCCondition2.MaxLength = 32767
        Me.TDBCCondition2.MouseCursor = System.Windows.Forms.Cursors.Default
        Me.TDBCCondition2.Name = "TDBCCondition2"
        Me.TDBCCondition2.PropBag = resources.GetString("TDBCCondition2.PropBag")
        Me.TDBCCondition2.RowDivider.Style = C1.Win.C1List.LineStyleEnum.None
        Me.TDBCCondition2.RowSubDividerColor = System.Drawing.Color.DarkGray
        Me.TDBCCondition2.Size = New System.Drawing.Size(180, 27)
        Me.TDBCCondition2.TabIndex = 22
        '
        'TDBCField2
        '
        Me.TDBCField2.AddItemSeparator = Global.Microsoft.VisualBasic.ChrW(59)
        Me.TDBCField2.Caption = ""
        Me.TDBCField2.CaptionHeight = 17
        Me.TDBCField2.CharacterCasing = System.Windows.Forms.CharacterCasing.Normal
        Me.TDBCField2.ColumnCaptionHeight = 17
        Me.TDBCField2.ColumnFooterHeight = 17
        Me.TDBCField2.DeadAreaBackColor = System.Drawing.Color.Empty
        Me.TDBCField2.EditorBackColor = System.Drawing.SystemColors.Window
        Me.TDBCField2.EditorFont = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TDBCField2.EditorForeColor = System.Drawing.SystemColors.WindowText
        Me.TDBCField2.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TDBCField2.Images.Add(CType(resources.GetObject("TDBCField2.Images"), System.Drawing.Image))
        Me.TDBCField2.ItemHeight = 15
        Me.TDBCField2.Location = New System.Drawing.Point(28, 112)
        Me.TDBCField2.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.TDBCField2.MatchEntryTimeout = CType(2000, Long)
        Me.TDBCField2.MaxDropDownItems = CType(5, Short)
        Me.TDBCField2.MaxLength = 32767
        Me.TDBCField2.MouseCursor = System.Windows.Forms.Cursors.Default
        Me.TDBCField2.Name = "TDBCField2"
        Me.TDBCField2.PropBag = resources.GetString("TDBCField2.PropBag")
        Me.TDBCField2.RowDivider.Style = C1.Win.C1List.LineStyleEnum.None
        Me.TDBCField2.RowSubDividerColor = System.Drawing.Color.DarkGray
        Me.TDBCField2.Size = New System.Drawing.Size(483, 27)
        Me.TDBCField2.TabIndex = 21
        '
        'TDBCCondition1
        '
        Me.TDBCCondition1.AddItemSeparator = Global.Microsoft.VisualBasic.ChrW(59)
        Me.TDBCCondition1.Caption = ""
        Me.TDBCCondition1.CaptionHeight = 17
        Me.TDBCCondition1.CharacterCasing = System.Windows.Forms.CharacterCasing.Normal
        Me.TDBCCondition1.ColumnCaptionHeight = 17
        Me.TDBCCondition1.ColumnFooterHeight = 17
        Me.TDBCCondition1.DeadAreaBackColor = System.Drawing.Color.Empty
        Me.TDBCCondition1.EditorBackColor = System.Drawing.SystemColors.Window
        Me.TDBCCondition1.EditorFont = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TDBCCondition1.EditorForeColor = System.Drawing.SystemColors.WindowText
        Me.TDBCCondition1.Images.Add(CType(resources.GetObject("TDBCCondition1.Images"), System.Drawing.Image))
        Me.TDBCCondition1.ItemHeight = 15
        Me.TDBCCondition1.Location = New System.Drawing.Point(525, 71)
        Me.TDBCCondition1.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.TDBCCondition1.MatchEntryTimeout = CType(2000, Long)
        Me.TDBCCondition1.MaxDropDownItems = CType(5, Short)
        Me.TDBCCondition1.MaxLength = 32767
        Me.TDBCCondition1.MouseCursor = System.Windows.Forms.Cursors.Default
        Me.TDBCCondition1.Name = "TDBCCondition1"
        Me.TDBCCondition1.PropBag = resources.GetString("TDBCCondition1.PropBag")
        Me.TDBCCondition1.RowDivider.Style = C1.Win.C1List.LineStyleEnum.None
        Me.TDBCCondition1.RowSubDividerColor = System.Drawing.Color.DarkGray
        Me.TDBCCondition1.Size = New System.Drawing.Size(180, 27)
        Me.TDBCCondition1.TabIndex = 20
        '
        'TDBCCondition0
        '
        Me.TDBCCondition0.AddItemSeparator = Global.Microsoft.VisualBasic.ChrW(59)
        Me.TDBCCondition0.Caption = ""
        Me.TDBCCondition0.CaptionHeight = 17
        Me.TDBCCondition0.CharacterCasing = System.Windows.Forms.CharacterCasing.Normal
        Me.TDBCCondition0.ColumnCaptionHeight = 17
        Me.TDBCCondition0.ColumnFooterHeight = 17
        Me.TDBCCondition0.DeadAreaBackColor = System.Drawing.Color.Empty
        Me.TDBCCondition0.EditorBackColor = System.Drawing.SystemColors.Window
        Me.TDBCCondition0.EditorFont = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TDBCCondition0.EditorForeColor = System.Drawing.SystemColors.WindowText
        Me.TDBCCondition0.Images.Add(CType(resources.GetObject("TDBCCondition0.Images"), System.Drawing.Image))
        Me.TDBCCondition0.ItemHeight = 15
        Me.TDBCCondition0.Location = New System.Drawing.Point(525, 29)
        Me.TDBCCondition0.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.TDBCCondition0.MatchEntryTimeout = CType(2000, Long)
        Me.TDBCCondition0.MaxDropDownItems = CType(5, Short)
        Me.TDBCCondition0.MaxLength = 32767
        Me.TDBCCondition0.MouseCursor = System.Windows.Forms.Cursors.Default
        Me.TDBCCondition0.Name = "TDBCCondition0"
        Me.TDBCCondition0.PropBag = resources.GetString("TDBCCondition0.PropBag")
        Me.TDBCCondition0.RowDivider.Style = C1.Win.C1List.LineStyleEnum.None
        Me.TDBCCondition0.RowSubDividerColor = System.Drawing.Color.DarkGray
        Me.TDBCCondition0.Size = New System.Drawing.Size(180, 27)
        Me.TDBCCondition0.TabIndex = 19
        '
        'TDBCField1
        '
        Me.TDBCField1.AddItemSeparator = Global.Microsoft.VisualBasic.ChrW(59)
        Me.TDBCField1.Caption = ""
        Me.TDBCField1.CaptionHeight = 17
        Me.TDBCField1.CharacterCasing = System.Windows.Forms.CharacterCasing.Normal
        Me.TDBCField1.ColumnCaptionHeight = 17
        Me.TDBCField1.ColumnFooterHeight = 17
        Me.TDBCField1.DeadAreaBackColor = System.Drawing.Color.Empty
        Me.TDBCField1.EditorBackColor = System.Drawing.SystemColors.Window
        Me.TDBCField1.EditorFont = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TDBCField1.EditorForeColor = System.Drawing.SystemColors.WindowText
        Me.TDBCField1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TDBCField1.Images.Add(CType(resources.GetObject("TDBCField1.Images"), System.Drawing.Image))
        Me.TDBCField1.ItemHeight = 15
        Me.TDBCField1.Location = New System.Drawing.Point(28, 71)
        Me.TDBCField1.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.TDBCField1.MatchEntryTimeout = CType(2000, Long)
        Me.TDBCField1.MaxDropDownItems = CType(5, Short)
        Me.TDBCField1.MaxLength = 32767
        Me.TDBCField1.MouseCursor = System.Windows.Forms.Cursors.Default
        Me.TDBCField1.Name = "TDBCField1"
        Me.TDBCField1.PropBag = resources.GetString("TDBCField1.PropBag")
        Me.TDBCField1.RowDivider.Style = C1.Win.C1List.LineStyleEnum.None
        Me.TDBCField1.RowSubDividerColor = System.Drawing.Color.DarkGray
        Me.TDBCField1.Size = New System.Drawing.Size(483, 27)
        Me.TDBCField1.TabIndex = 18
        '
        'TDBCField0
        '
        Me.TDBCField0.AddItemSeparator = Global.Microsoft.VisualBasic.ChrW(59)
        Me.TDBCField0.Caption = ""
        Me.TDBCField0.CaptionHeight = 17
        Me.TDBCField0.CharacterCasing = System.Windows.Forms.CharacterCasing.Normal
        Me.TDBCField0.ColumnCaptionHeight = 17
        Me.TDBCField0.ColumnFooterHeight = 17
        Me.TDBCField0.DeadAreaBackColor = System.Drawing.Color.Empty
        Me.TDBCField0.EditorBackColor = System.Drawing.SystemColors.Window
        Me.TDBCField0.EditorFont = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TDBCField0.EditorForeColor = System.Drawing.SystemColors.WindowText
        Me.TDBCField0.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TDBCField0.Images.Add(CType(resources.GetObject("TDBCField0.Images"), System.Drawing.Image))
        Me.TDBCField0.ItemHeight = 15
        Me.TDBCField0.Location = New System.Drawing.Point(28, 29)
        Me.TDBCField0.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.TDBCField0.MatchEntryTimeout = CType(2000, Long)
        Me.TDBCField0.MaxDropDownItems = CType(5, Short)
        Me.TDBCField0.MaxLength = 32767
        Me.TDBCField0.MouseCursor = System.Windows.Forms.Cursors.Default
        Me.TDBCField0.Name = "TDBCField0"
        Me.TDBCField0.PropBag = resources.GetString("TDBCField0.PropBag")
        Me.TDBCField0.RowDivider.Style = C1.Win.C1List.LineStyleEnum.None
        Me.TDBCField0.RowSubDividerColor = System.Drawing.Color.DarkGray
        Me.TDBCField0.Size = New System.Drawing.Size(483, 27)
        Me.TDBCField0.TabIndex = 17
        '
        'fraCostCentreRanges
        '
        Me.fraCostCentreRanges.Controls.Add(Me.Label18)
        Me.fraCostCentreRanges.Controls.Add(Me.tdbcEndAccountCode)
        Me.fraCostCentreRanges.Controls.Add(Me.Label19)
        Me.fraCostCentreRanges.Controls.Add(Me.tdbcStartAccountCode)
        Me.fraCostCentreRanges.Controls.Add(Me.Label16)
        Me.fraCostCentreRanges.Controls.Add(Me.tdbcEndCostCentre)
        Me.fraCostCentreRanges.Controls.Add(Me.Label17)
        Me.fraCostCentreRanges.Controls.Add(Me.tdbcStartCostCentre)
        Me.fraCostCentreRanges.Controls.Add(Me.txtEndAccountCode)
        Me.fraCostCentreRanges.Controls.Add(Me.txtStartAccountCode)
        Me.fraCostCentreRanges.Controls.Add(Me.txtEndCostCentre)
        Me.fraCostCentreRanges.Controls.Add(Me.txtStartCostCentre)
        Me.fraCostCentreRanges.Location = New System.Drawing.Point(579, 29)
        Me.fraCostCentreRanges.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.fraCostCentreRanges.Name = "fraCostCentreRanges"
        Me.fraCostCentreRanges.Padding = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.fraCostCentreRanges.Size = New System.Drawing.Size(722, 128)
        Me.fraCostCentreRanges.TabIndex = 1
        Me.fraCostCentreRanges.TabStop = False
        '
        'Label18
        '
        Me.Label18.AutoSize = True
        Me.Label18.Location = New System.Drawing.Point(376, 75)
        Me.Label18.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label18.Name = "Label18"
        Me.Label18.Size = New System.Drawing.Size(143, 20)
        Me.Label18.TabIndex = 25
        Me.Label18.Text = "End Account Code"
        '
        'tdbcEndAccountCode
        '
        Me.tdbcEndAccountCode.AddItemSeparator = Global.Microsoft.VisualBasic.ChrW(59)
        Me.tdbcEndAccountCode.Caption = ""
        Me.tdbcEndAccountCode.CaptionHeight = 17
        Me.tdbcEndAccountCode.CharacterCasing = System.Windows.Forms.CharacterCasing.Normal
        Me.tdbcEndAccountCode.ColumnCaptionHeight = 17
        Me.tdbcEndAccountCode.ColumnFooterHeight = 17
        Me.tdbcEndAccountCode.DeadAreaBackColor = System.Drawing.Color.Empty
        Me.tdbcEndAccountCode.EditorBackColor = System.Drawing.SystemColors.Window
        Me.tdbcEndAccountCode.EditorFont = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.tdbcEndAccountCode.EditorForeColor = System.Drawing.SystemColors.WindowText
        Me.tdbcEndAccountCode.Images.Add(CType(resources.GetObject("tdbcEndAccountCode.Images"), System.Drawing.Image))
        Me.tdbcEndAccountCode.ItemHeight = 15
        Me.tdbcEndAccountCode.Location = New System.Drawing.Point(540, 71)
        Me.tdbcEndAccountCode.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.tdbcEndAccountCode.MatchEntryTimeout = CType(2000, Long)
        Me.tdbcEndAccountCode.MaxDropDownItems = CType(5, Short)
        Me.tdbcEndAccountCode.MaxLength = 32767
        Me.tdbcEndAccountCode.MouseCursor = System.Windows.Forms.Cursors.Default
        Me.tdbcEndAccountCode.Name = "tdbcEndAccountCode"
        Me.tdbcEndAccountCode.PropBag = resources.GetString("tdbcEndAccountCode.PropBag")
        Me.tdbcEndAccountCode.RowDivider.Style = C1.Win.C1List.LineStyleEnum.None
        Me.tdbcEndAccountCode.RowSubDividerColor = System.Drawing.Color.DarkGray
        Me.tdbcEndAccountCode.Size = New System.Drawing.Size(172, 27)
        Me.tdbcEndAccountCode.TabIndex = 24
        '
        'Label19
        '
        Me.Label19.AutoSize = True
        Me.Label19.Location = New System.Drawing.Point(376, 34)
        Me.Label19.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label19.Name = "Label19"
        Me.Label19.Size = New System.Drawing.Size(149, 20)
        Me.Label19.TabIndex = 23
        Me.Label19.Text = "Start Account Code"
        '
        'tdbcStartAccountCode
        '
        Me.tdbcStartAccountCode.AddItemSeparator = Global.Microsoft.VisualBasic.ChrW(59)
        Me.tdbcStartAccountCode.Caption = ""
        Me.tdbcStartAccountCode.CaptionHeight = 17
        Me.tdbcStartAccountCode.CharacterCasing = System.Windows.Forms.CharacterCasing.Normal
        Me.tdbcStartAccountCode.ColumnCaptionHeight = 17
        Me.tdbcStartAccountCode.ColumnFooterHeight = 17
        Me.tdbcStartAccountCode.DeadAreaBackColor = System.Drawing.Color.Empty
        Me.tdbcStartAccountCode.EditorBackColor = System.Drawing.SystemColors.Window
        Me.tdbcStartAccountCode.EditorFont = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.tdbcStartAccountCode.EditorForeColor = System.Drawing.SystemColors.WindowText
        Me.tdbcStartAccountCode.Images.Add(CType(resources.GetObject("tdbcStartAccountCode.Images"), System.Drawing.Image))
        Me.tdbcStartAccountCode.ItemHeight = 15
        Me.tdbcStartAccountCode.Location = New System.Drawing.Point(540, 29)
        Me.tdbcStartAccountCode.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.tdbcStartAccountCode.MatchEntryTimeout = CType(2000, Long)
        Me.tdbcStartAccountCode.MaxDropDownItems = CType(5, Short)
        Me.tdbcStartAccountCode.MaxLength = 32767
        Me.tdbcStartAccountCode.MouseCursor = System.Windows.Forms.Cursors.Default
        Me.tdbcStartAccountCode.Name = "tdbcStartAccountCode"
        Me.tdbcStartAccountCode.PropBag = resources.GetString("tdbcStartAccountCode.PropBag")
        Me.tdbcStartAccountCode.RowDivider.Style = C1.Win.C1List.LineStyleEnum.None
        Me.tdbcStartAccountCode.RowSubDividerColor = System.Drawing.Color.DarkGray
        Me.tdbcStartAccountCode.Size = New System.Drawing.Size(172, 27)
        Me.tdbcStartAccountCode.TabIndex = 22
        '
        'Label16
        '
        Me.Label16.AutoSize = True
        Me.Label16.Location = New System.Drawing.Point(14, 75)
        Me.Label16.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label16.Name = "Label16"
        Me.Label16.Size = New System.Drawing.Size(127, 20)
        Me.Label16.TabIndex = 21
        Me.Label16.Text = "End Cost Centre"
        '
        'tdbcEndCostCentre
        '
        Me.tdbcEndCostCentre.AddItemSeparator = Global.Microsoft.VisualBasic.ChrW(59)
        Me.tdbcEndCostCentre.Caption = ""
        Me.tdbcEndCostCentre.CaptionHeight = 17
        Me.tdbcEndCostCentre.CharacterCasing = System.Windows.Forms.CharacterCasing.Normal
        Me.tdbcEndCostCentre.ColumnCaptionHeight = 17
        Me.tdbcEndCostCentre.ColumnFooterHeight = 17
        Me.tdbcEndCostCentre.DeadAreaBackColor = System.Drawing.Color.Empty
        Me.tdbcEndCostCentre.EditorBackColor = System.Drawing.SystemColors.Window
        Me.tdbcEndCostCentre.EditorFont = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.tdbcEndCostCentre.EditorForeColor = System.Drawing.SystemColors.WindowText
        Me.tdbcEndCostCentre.Images.Add(CType(resources.GetObject("tdbcEndCostCentre.Images"), System.Drawing.Image))
        Me.tdbcEndCostCentre.ItemHeight = 15
        Me.tdbcEndCostCentre.Location = New System.Drawing.Point(148, 71)
        Me.tdbcEndCostCentre.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.tdbcEndCostCentre.MatchEntryTimeout = CType(2000, Long)
        Me.tdbcEndCostCentre.MaxDropDownItems = CType(5, Short)
        Me.tdbcEndCostCentre.MaxLength = 32767
        Me.tdbcEndCostCentre.MouseCursor = System.Windows.Forms.Cursors.Default
        Me.tdbcEndCostCentre.Name = "tdbcEndCostCentre"
        Me.tdbcEndCostCentre.PropBag = resources.GetString("tdbcEndCostCentre.PropBag")
        Me.tdbcEndCostCentre.RowDivider.Style = C1.Win.C1List.LineStyleEnum.None
        Me.tdbcEndCostCentre.RowSubDividerColor = System.Drawing.Color.DarkGray
        Me.tdbcEndCostCentre.Size = New System.Drawing.Size(200, 27)
        Me.tdbcEndCostCentre.TabIndex = 20
        '
        'Label17
        '
        Me.Label17.AutoSize = True
        Me.Label17.Location = New System.Drawing.Point(14, 34)
        Me.Label17.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label17.Name = "Label17"
        Me.Label17.Size = New System.Drawing.Size(133, 20)
        Me.Label17.TabIndex = 19
        Me.Label17.Text = "Start Cost Centre"
        '
        'tdbcStartCostCentre
        '
        Me.tdbcStartCostCentre.AddItemSeparator = Global.Microsoft.VisualBasic.ChrW(59)
        Me.tdbcStartCostCentre.Caption = ""
        Me.tdbcStartCostCentre.CaptionHeight = 17
        Me.tdbcStartCostCentre.CharacterCasing = System.Windows.Forms.CharacterCasing.Normal
        Me.tdbcStartCostCentre.ColumnCaptionHeight = 17
        Me.tdbcStartCostCentre.ColumnFooterHeight = 17
        Me.tdbcStartCostCentre.DeadAreaBackColor = System.Drawing.Color.Empty
        Me.tdbcStartCostCentre.EditorBackColor = System.Drawing.SystemColors.Window
        Me.tdbcStartCostCentre.EditorFont = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.tdbcStartCostCentre.EditorForeColor = System.Drawing.SystemColors.WindowText
        Me.tdbcStartCostCentre.Images.Add(CType(resources.GetObject("tdbcStartCostCentre.Images"), System.Drawing.Image))
        Me.tdbcStartCostCentre.ItemHeight = 15
        Me.tdbcStartCostCentre.Location = New System.Drawing.Point(148, 29)
        Me.tdbcStartCostCentre.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.tdbcStartCostCentre.MatchEntryTimeout = CType(2000, Long)
        Me.tdbcStartCostCentre.MaxDropDownItems = CType(5, Short)
        Me.tdbcStartCostCentre.MaxLength = 32767
        Me.tdbcStartCostCentre.MouseCursor = System.Windows.Forms.Cursors.Default
        Me.tdbcStartCostCentre.Name = "tdbcStartCostCentre"
        Me.tdbcStartCostCentre.PropBag = resources.GetString("tdbcStartCostCentre.PropBag")
        Me.tdbcStartCostCentre.RowDivider.Style = C1.Win.C1List.LineStyleEnum.None
        Me.tdbcStartCostCentre.RowSubDividerColor = System.Drawing.Color.DarkGray
        Me.tdbcStartCostCentre.Size = New System.Drawing.Size(200, 27)
        Me.tdbcStartCostCentre.TabIndex = 18
        '
        'txtEndAccountCode
        '
        Me.txtEndAccountCode.Location = New System.Drawing.Point(540, 72)
        Me.txtEndAccountCode.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.txtEndAccountCode.Name = "txtEndAccountCode"
        Me.txtEndAccountCode.Size = New System.Drawing.Size(170, 26)
        Me.txtEndAccountCode.TabIndex = 29
        Me.txtEndAccountCode.Visible = False
        '
        'txtStartAccountCode
        '
        Me.txtStartAccountCode.Location = New System.Drawing.Point(540, 29)
        Me.txtStartAccountCode.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.txtStartAccountCode.Name = "txtStartAccountCode"
        Me.txtStartAccountCode.Size = New System.Drawing.Size(170, 26)
        Me.txtStartAccountCode.TabIndex = 28
        Me.txtStartAccountCode.Visible = False
        '
        'txtEndCostCentre
        '
        Me.txtEndCostCentre.Location = New System.Drawing.Point(148, 71)
        Me.txtEndCostCentre.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.txtEndCostCentre.Name = "txtEndCostCentre"
        Me.txtEndCostCentre.Size = New System.Drawing.Size(196, 26)
        Me.txtEndCostCentre.TabIndex = 27
        Me.txtEndCostCentre.Visible = False
        '
        'txtStartCostCentre
        '
        Me.txtStartCostCentre.Location = New System.Drawing.Point(148, 31)
        Me.txtStartCostCentre.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.txtStartCostCentre.Name = "txtStartCostCentre"
        Me.txtStartCostCentre.Size = New System.Drawing.Size(196, 26)
        Me.txtStartCostCentre.TabIndex = 26
        Me.txtStartCostCentre.Visible = False
        '
        'fraNominalCodeRanges
        '
        Me.fraNominalCodeRanges.Controls.Add(Me.LblEndRng)
        Me.fraNominalCodeRanges.Controls.Add(Me.TDBCEndPostingCode)
        Me.fraNominalCodeRanges.Controls.Add(Me.LblStRng)
        Me.fraNominalCodeRanges.Controls.Add(Me.TDBCStartPostingCode)
        Me.fraNominalCodeRanges.Controls.Add(Me.txtEndPostingCode)
        Me.fraNominalCodeRanges.Controls.Add(Me.txtStartPostingCode)
        Me.fraNominalCodeRanges.Location = New System.Drawing.Point(18, 29)
        Me.fraNominalCodeRanges.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.fraNominalCodeRanges.Name = "fraNominalCodeRanges"
        Me.fraNominalCodeRanges.Padding = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.fraNominalCodeRanges.Size = New System.Drawing.Size(552, 128)
        Me.fraNominalCodeRanges.TabIndex = 0
        Me.fraNominalCodeRanges.TabStop = False
        Me.fraNominalCodeRanges.Text = "Nominal Codes"
        '
        'LblEndRng
        '
        Me.LblEndRng.AutoSize = True
        Me.LblEndRng.Location = New System.Drawing.Point(24, 75)
        Me.LblEndRng.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.LblEndRng.Name = "LblEndRng"
        Me.LblEndRng.Size = New System.Drawing.Size(141, 20)
        Me.LblEndRng.TabIndex = 17
        Me.LblEndRng.Text = "End Nominal Code"
        '
        'TDBCEndPostingCode
        '
        Me.TDBCEndPostingCode.AddItemSeparator = Global.Microsoft.VisualBasic.ChrW(59)
        Me.TDBCEndPostingCode.Caption = ""
        Me.TDBCEndPostingCode.CaptionHeight = 17
        Me.TDBCEndPostingCode.CharacterCasing = System.Windows.Forms.CharacterCasing.Normal
        Me.TDBCEndPostingCode.ColumnCaptionHeight = 17
        Me.TDBCEndPostingCode.ColumnFooterHeight = 17
        Me.TDBCEndPostingCode.DeadAreaBackColor = System.Drawing.Color.Empty
        Me.TDBCEndPostingCode.EditorBackColor = System.Drawing.SystemColors.Window
        Me.TDBCEndPostingCode.EditorFont = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TDBCEndPostingCode.EditorForeColor = System.Drawing.SystemColors.WindowText
        Me.TDBCEndPostingCode.Images.Add(CType(resources.GetObject("TDBCEndPostingCode.Images"), System.Drawing.Image))
        Me.TDBCEndPostingCode.ItemHeight = 15
        Me.TDBCEndPostingCode.Location = New System.Drawing.Point(188, 71)
        Me.TDBCEndPostingCode.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.TDBCEndPostingCode.MatchEntryTimeout = CType(2000, Long)
        Me.TDBCEndPostingCode.MaxDropDownItems = CType(5, Short)
        Me.TDBCEndPostingCode.MaxLength = 32767
        Me.TDBCEndPostingCode.MouseCursor = System.Windows.Forms.Cursors.Default
        Me.TDBCEndPostingCode.Name = "TDBCEndPostingCode"
        Me.TDBCEndPostingCode.PropBag = resources.GetString("TDBCEndPostingCode.PropBag")
        Me.TDBCEndPostingCode.RowDivider.Style = C1.Win.C1List.LineStyleEnum.None
        Me.TDBCEndPostingCode.RowSubDividerColor = System.Drawing.Color.DarkGray
        Me.TDBCEndPostingCode.Size = New System.Drawing.Size(350, 27)
        Me.TDBCEndPostingCode.TabIndex = 16
        '
        'LblStRng
        '
        Me.LblStRng.AutoSize = True
        Me.LblStRng.Location = New System.Drawing.Point(24, 34)
        Me.LblStRng.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.LblStRng.Name = "LblStRng"
        Me.LblStRng.Size = New System.Drawing.Size(147, 20)
        Me.LblStRng.TabIndex = 15
        Me.LblStRng.Text = "Start Nominal Code"
        '
        'TDBCStartPostingCode
        '
        Me.TDBCStartPostingCode.AddItemSeparator = Global.Microsoft.VisualBasic.ChrW(59)
        Me.TDBCStartPostingCode.Caption = ""
        Me.TDBCStartPostingCode.CaptionHeight = 17
        Me.TDBCStartPostingCode.CharacterCasing = System.Windows.Forms.CharacterCasing.Normal
        Me.TDBCStartPostingCode.ColumnCaptionHeight = 17
        Me.TDBCStartPostingCode.ColumnFooterHeight = 17
        Me.TDBCStartPostingCode.DeadAreaBackColor = System.Drawing.Color.Empty
        Me.TDBCStartPostingCode.EditorBackColor = System.Drawing.SystemColors.Window
        Me.TDBCStartPostingCode.EditorFont = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TDBCStartPostingCode.EditorForeColor = System.Drawing.SystemColors.WindowText
        Me.TDBCStartPostingCode.Images.Add(CType(resources.GetObject("TDBCStartPostingCode.Images"), System.Drawing.Image))
        Me.TDBCStartPostingCode.ItemHeight = 15
        Me.TDBCStartPostingCode.Location = New System.Drawing.Point(188, 29)
        Me.TDBCStartPostingCode.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.TDBCStartPostingCode.MatchEntryTimeout = CType(2000, Long)
        Me.TDBCStartPostingCode.MaxDropDownItems = CType(5, Short)
        Me.TDBCStartPostingCode.MaxLength = 32767
        Me.TDBCStartPostingCode.MouseCursor = System.Windows.Forms.Cursors.Default
        Me.TDBCStartPostingCode.Name = "TDBCStartPostingCode"
        Me.TDBCStartPostingCode.PropBag = resources.GetString("TDBCStartPostingCode.PropBag")
        Me.TDBCStartPostingCode.RowDivider.Style = C1.Win.C1List.LineStyleEnum.None
        Me.TDBCStartPostingCode.RowSubDividerColor = System.Drawing.Color.DarkGray
        Me.TDBCStartPostingCode.Size = New System.Drawing.Size(350, 27)
        Me.TDBCStartPostingCode.TabIndex = 14
        '
        'txtEndPostingCode
        '
        Me.txtEndPostingCode.Location = New System.Drawing.Point(188, 71)
        Me.txtEndPostingCode.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.txtEndPostingCode.Name = "txtEndPostingCode"
        Me.txtEndPostingCode.Size = New System.Drawing.Size(348, 26)
        Me.txtEndPostingCode.TabIndex = 19
        Me.txtEndPostingCode.Visible = False
        '
        'txtStartPostingCode
        '
        Me.txtStartPostingCode.Location = New System.Drawing.Point(188, 31)
        Me.txtStartPostingCode.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.txtStartPostingCode.Name = "txtStartPostingCode"
        Me.txtStartPostingCode.Size = New System.Drawing.Size(348, 26)
        Me.txtStartPostingCode.TabIndex = 18
        Me.txtStartPostingCode.Visible = False
        '
        'frmDownload
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(9.0!, 20.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.White
        Me.ClientSize = New System.Drawing.Size(1341, 817)
        Me.ControlBox = False
        Me.Controls.Add(Me.fraRanges)
        Me.Controls.Add(Me.fraOptions)
        Me.Controls.Add(Me.Panel1)
        Me.Controls.Add(Me.pnlBottomBtn)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Name = "frmDownload"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.TopMost = True
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        CType(Me.picIcon, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlBottomBtn.ResumeLayout(False)
        Me.frmBudgetCodes.ResumeLayout(False)
        Me.frmBudgetCodes.PerformLayout()
        CType(Me.TDBCBudgetCode_1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TDBCBudgetCode_12, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TDBCBudgetCode_11, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TDBCBudgetCode_10, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TDBCBudgetCode_9, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TDBCBudgetCode_8, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TDBCBudgetCode_7, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TDBCBudgetCode_6, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TDBCBudgetCode_5, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TDBCBudgetCode_4, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TDBCBudgetCode_3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TDBCBudgetCode_2, System.ComponentModel.ISupportInitialize).EndInit()
        Me.fraOptions.ResumeLayout(False)
        Me.fraOptions.PerformLayout()
        CType(Me.TDBCPeriodNumber, System.ComponentModel.ISupportInitialize).EndInit()
        Me.fraRanges.ResumeLayout(False)
        Me.GroupBox7.ResumeLayout(False)
        CType(Me.TDBLType, System.ComponentModel.ISupportInitialize).EndInit()
        Me.fraConditions.ResumeLayout(False)
        CType(Me.TDBNCondValue2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TDBNCondValue1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TDBNCondValue0, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TDBCCondition2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TDBCField2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TDBCCondition1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TDBCCondition0, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TDBCField1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TDBCField0, System.ComponentModel.ISupportInitialize).EndInit()
        Me.fraCostCentreRanges.ResumeLayout(False)
        Me.fraCostCentreRanges.PerformLayout()
        CType(Me.tdbcEndAccountCode, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.tdbcStartAccountCode, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.tdbcEndCostCentre, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.tdbcStartCostCentre, System.ComponentModel.ISupportInitialize).EndInit()
        Me.fraNominalCodeRanges.ResumeLayout(False)
        Me.fraNominalCodeRanges.PerformLayout()
        CType(Me.TDBCEndPostingCode, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TDBCStartPostingCode, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents pnlClose As System.Windows.Forms.Panel
    Friend WithEvents lblTitle As System.Windows.Forms.Label
    Friend WithEvents pnlBottomBtn As System.Windows.Forms.Panel
    Public WithEvents CmdOk As System.Windows.Forms.Button
    Public WithEvents CmdCancel As System.Windows.Forms.Button
    Friend WithEvents picIcon As System.Windows.Forms.PictureBox
    Friend WithEvents frmBudgetCodes As System.Windows.Forms.GroupBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents TDBCBudgetCode_12 As C1.Win.C1List.C1Combo
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents TDBCBudgetCode_11 As C1.Win.C1List.C1Combo
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents TDBCBudgetCode_10 As C1.Win.C1List.C1Combo
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents TDBCBudgetCode_9 As C1.Win.C1List.C1Combo
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents TDBCBudgetCode_8 As C1.Win.C1List.C1Combo
    Friend WithEvents Label12 As System.Windows.Forms.Label
    Friend WithEvents TDBCBudgetCode_7 As C1.Win.C1List.C1Combo
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents TDBCBudgetCode_6 As C1.Win.C1List.C1Combo
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents TDBCBudgetCode_5 As C1.Win.C1List.C1Combo
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents TDBCBudgetCode_3 As C1.Win.C1List.C1Combo
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents TDBCBudgetCode_2 As C1.Win.C1List.C1Combo
    Friend WithEvents fraOptions As System.Windows.Forms.GroupBox
    Friend WithEvents chkTurnCalcOff As System.Windows.Forms.CheckBox
    Friend WithEvents chkPCSWithNoBudgets As System.Windows.Forms.CheckBox
    Friend WithEvents chkUsePCsOnSpreadsheet As System.Windows.Forms.CheckBox
    Friend WithEvents Label13 As System.Windows.Forms.Label
    Friend WithEvents TDBCPeriodNumber As C1.Win.C1List.C1Combo
    Friend WithEvents fraRanges As System.Windows.Forms.GroupBox
    Friend WithEvents GroupBox7 As System.Windows.Forms.GroupBox
    Friend WithEvents fraConditions As System.Windows.Forms.GroupBox
    Friend WithEvents fraCostCentreRanges As System.Windows.Forms.GroupBox
    Friend WithEvents fraNominalCodeRanges As System.Windows.Forms.GroupBox
    Friend WithEvents LblEndRng As System.Windows.Forms.Label
    Friend WithEvents TDBCEndPostingCode As C1.Win.C1List.C1Combo
    Friend WithEvents LblStRng As System.Windows.Forms.Label
    Friend WithEvents TDBCStartPostingCode As C1.Win.C1List.C1Combo
    Public WithEvents cmdClearAllConditions As System.Windows.Forms.Button
    Friend WithEvents TDBLType As C1.Win.C1List.C1List
    Friend WithEvents TDBCCondition2 As C1.Win.C1List.C1Combo
    Friend WithEvents TDBCField2 As C1.Win.C1List.C1Combo
    Friend WithEvents TDBCCondition1 As C1.Win.C1List.C1Combo
    Friend WithEvents TDBCCondition0 As C1.Win.C1List.C1Combo
    Friend WithEvents TDBCField1 As C1.Win.C1List.C1Combo
    Friend WithEvents TDBCField0 As C1.Win.C1List.C1Combo
    Friend WithEvents Label18 As System.Windows.Forms.Label
    Friend WithEvents tdbcEndAccountCode As C1.Win.C1List.C1Combo
    Friend WithEvents Label19 As System.Windows.Forms.Label
    Friend WithEvents tdbcStartAccountCode As C1.Win.C1List.C1Combo
    Friend WithEvents Label16 As System.Windows.Forms.Label
    Friend WithEvents tdbcEndCostCentre As C1.Win.C1List.C1Combo
    Friend WithEvents Label17 As System.Windows.Forms.Label
    Friend WithEvents tdbcStartCostCentre As C1.Win.C1List.C1Combo
    Friend WithEvents txtEndAccountCode As System.Windows.Forms.TextBox
    Friend WithEvents txtStartAccountCode As System.Windows.Forms.TextBox
    Friend WithEvents txtEndCostCentre As System.Windows.Forms.TextBox
    Friend WithEvents txtStartCostCentre As System.Windows.Forms.TextBox
    Friend WithEvents txtEndPostingCode As System.Windows.Forms.TextBox
    Friend WithEvents txtStartPostingCode As System.Windows.Forms.TextBox
    Friend WithEvents TDBNCondValue2 As C1.Win.C1Input.C1NumericEdit
    Friend WithEvents TDBNCondValue1 As C1.Win.C1Input.C1NumericEdit
    Friend WithEvents TDBNCondValue0 As C1.Win.C1Input.C1NumericEdit
    Friend WithEvents TDBCBudgetCode_4 As C1.Win.C1List.C1Combo
    Friend WithEvents TDBCBudgetCode_1 As C1.Win.C1List.C1Combo
End Class
