<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmTransactions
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmTransactions))
        Me.pnlBottomBtn = New System.Windows.Forms.Panel()
        Me.CmdOk = New System.Windows.Forms.Button()
        Me.CmdCancel = New System.Windows.Forms.Button()
        Me.TDBGridTrans = New C1.Win.C1TrueDBGrid.C1TrueDBGrid()
        Me.Panel2 = New System.Windows.Forms.Panel()
        Me.MenuStrip1 = New System.Windows.Forms.MenuStrip()
        Me.mnuFile = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuPrint = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuExit = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuView = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuTransactionGroup = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuAnalyse = New System.Windows.Forms.ToolStripMenuItem()
        Me.pnlBottomBtn.SuspendLayout()
        CType(Me.TDBGridTrans, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Panel2.SuspendLayout()
        Me.MenuStrip1.SuspendLayout()
        Me.SuspendLayout()
        '
        'pnlBottomBtn
        '
        Me.pnlBottomBtn.BackColor = System.Drawing.Color.White
        Me.pnlBottomBtn.Controls.Add(Me.CmdOk)
        Me.pnlBottomBtn.Controls.Add(Me.CmdCancel)
        Me.pnlBottomBtn.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.pnlBottomBtn.Location = New System.Drawing.Point(0, 692)
        Me.pnlBottomBtn.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.pnlBottomBtn.Name = "pnlBottomBtn"
        Me.pnlBottomBtn.Size = New System.Drawing.Size(1130, 54)
        Me.pnlBottomBtn.TabIndex = 60
        '
        'CmdOk
        '
        Me.CmdOk.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CmdOk.BackColor = System.Drawing.SystemColors.Control
        Me.CmdOk.Cursor = System.Windows.Forms.Cursors.Default
        Me.CmdOk.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CmdOk.ForeColor = System.Drawing.SystemColors.ControlText
        Me.CmdOk.Location = New System.Drawing.Point(904, 6)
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
        Me.CmdCancel.Location = New System.Drawing.Point(1016, 6)
        Me.CmdCancel.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.CmdCancel.Name = "CmdCancel"
        Me.CmdCancel.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.CmdCancel.Size = New System.Drawing.Size(99, 40)
        Me.CmdCancel.TabIndex = 6
        Me.CmdCancel.Text = "&Cancel"
        Me.CmdCancel.UseVisualStyleBackColor = False
        '
        'TDBGridTrans
        '
        Me.TDBGridTrans.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TDBGridTrans.ColumnFooters = True
        Me.TDBGridTrans.DataView = C1.Win.C1TrueDBGrid.DataViewEnum.GroupBy
        Me.TDBGridTrans.GroupByCaption = "Drag a column header here to group by that column"
        Me.TDBGridTrans.Images.Add(CType(resources.GetObject("TDBGridTrans.Images"), System.Drawing.Image))
        Me.TDBGridTrans.Location = New System.Drawing.Point(16, 108)
        Me.TDBGridTrans.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.TDBGridTrans.MultiSelect = C1.Win.C1TrueDBGrid.MultiSelectEnum.Simple
        Me.TDBGridTrans.Name = "TDBGridTrans"
        Me.TDBGridTrans.PreviewInfo.Location = New System.Drawing.Point(0, 0)
        Me.TDBGridTrans.PreviewInfo.Size = New System.Drawing.Size(0, 0)
        Me.TDBGridTrans.PreviewInfo.ZoomFactor = 75.0R
        Me.TDBGridTrans.PrintInfo.PageSettings = CType(resources.GetObject("TDBGridTrans.PrintInfo.PageSettings"), System.Drawing.Printing.PageSettings)
        Me.TDBGridTrans.PropBag = resources.GetString("TDBGridTrans.PropBag")
        Me.TDBGridTrans.Size = New System.Drawing.Size(1094, 573)
        Me.TDBGridTrans.TabIndex = 61
        Me.TDBGridTrans.Text = "C1TrueDBGrid1"
        '
        'Panel2
        '
        Me.Panel2.Controls.Add(Me.MenuStrip1)
        Me.Panel2.Dock = System.Windows.Forms.DockStyle.Top
        Me.Panel2.Location = New System.Drawing.Point(0, 0)
        Me.Panel2.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(1130, 49)
        Me.Panel2.TabIndex = 62
        '
        'MenuStrip1
        '
        Me.MenuStrip1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.MenuStrip1.GripMargin = New System.Windows.Forms.Padding(2, 2, 0, 2)
        Me.MenuStrip1.ImageScalingSize = New System.Drawing.Size(24, 24)
        Me.MenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuFile, Me.mnuView, Me.mnuAnalyse})
        Me.MenuStrip1.Location = New System.Drawing.Point(0, 0)
        Me.MenuStrip1.Name = "MenuStrip1"
        Me.MenuStrip1.Size = New System.Drawing.Size(1130, 49)
        Me.MenuStrip1.TabIndex = 1
        Me.MenuStrip1.Text = "MenuStrip1"
        '
        'mnuFile
        '
        Me.mnuFile.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuPrint, Me.mnuExit})
        Me.mnuFile.Name = "mnuFile"
        Me.mnuFile.Size = New System.Drawing.Size(54, 43)
        Me.mnuFile.Text = "File"
        '
        'mnuPrint
        '
        Me.mnuPrint.Name = "mnuPrint"
        Me.mnuPrint.Size = New System.Drawing.Size(150, 34)
        Me.mnuPrint.Text = "Print"
        '
        'mnuExit
        '
        Me.mnuExit.Name = "mnuExit"
        Me.mnuExit.Size = New System.Drawing.Size(150, 34)
        Me.mnuExit.Text = "Exit"
        '
        'mnuView
        '
        Me.mnuView.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuTransactionGroup})
        Me.mnuView.Name = "mnuView"
        Me.mnuView.Size = New System.Drawing.Size(65, 43)
        Me.mnuView.Text = "View"
        '
        'mnuTransactionGroup
        '
        Me.mnuTransactionGroup.Name = "mnuTransactionGroup"
        Me.mnuTransactionGroup.Size = New System.Drawing.Size(257, 34)
        Me.mnuTransactionGroup.Text = "Transaction Group"
        '
        'mnuAnalyse
        '
        Me.mnuAnalyse.Name = "mnuAnalyse"
        Me.mnuAnalyse.Size = New System.Drawing.Size(89, 43)
        Me.mnuAnalyse.Text = "Analyse"
        '
        'frmTransactions
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(9.0!, 20.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.White
        Me.ClientSize = New System.Drawing.Size(1130, 746)
        Me.Controls.Add(Me.Panel2)
        Me.Controls.Add(Me.TDBGridTrans)
        Me.Controls.Add(Me.pnlBottomBtn)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.KeyPreview = True
        Me.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmTransactions"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Transaction Details"
        Me.pnlBottomBtn.ResumeLayout(False)
        CType(Me.TDBGridTrans, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Panel2.ResumeLayout(False)
        Me.Panel2.PerformLayout()
        Me.MenuStrip1.ResumeLayout(False)
        Me.MenuStrip1.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents pnlBottomBtn As System.Windows.Forms.Panel
    Public WithEvents CmdOk As System.Windows.Forms.Button
    Public WithEvents CmdCancel As System.Windows.Forms.Button
    Friend WithEvents Panel2 As System.Windows.Forms.Panel
    Friend WithEvents MenuStrip1 As System.Windows.Forms.MenuStrip
    Friend WithEvents mnuFile As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuPrint As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuExit As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuView As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuTransactionGroup As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuAnalyse As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents TDBGridTrans As C1.Win.C1TrueDBGrid.C1TrueDBGrid

End Class
