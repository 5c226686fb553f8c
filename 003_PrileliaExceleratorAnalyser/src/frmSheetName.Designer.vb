<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Public Class frmSheetName
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()>
    Overloads Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing Then
                If Not (components Is Nothing) Then
                    components.Dispose()
                End If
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
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.pnlBottomBtn = New System.Windows.Forms.Panel
        Me.CmdOk = New System.Windows.Forms.Button
        Me.CmdCancel = New System.Windows.Forms.Button
        Me.GroupBox1 = New System.Windows.Forms.GroupBox
        Me.txtSheetName = New System.Windows.Forms.TextBox
        Me.GroupBox2 = New System.Windows.Forms.GroupBox
        Me.chkDescription = New System.Windows.Forms.CheckBox
        Me.chkAnalysis1 = New System.Windows.Forms.CheckBox
        Me.chkAnalysis2 = New System.Windows.Forms.CheckBox
        Me.chkAnalysis3 = New System.Windows.Forms.CheckBox
        Me.chkPostingCode = New System.Windows.Forms.CheckBox
        Me.GroupBox3 = New System.Windows.Forms.GroupBox
        Me.chkSepSheet = New System.Windows.Forms.CheckBox
        Me.pnlBottomBtn.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        Me.GroupBox3.SuspendLayout()
        Me.SuspendLayout()
        '
        'pnlBottomBtn
        '
        Me.pnlBottomBtn.BackColor = System.Drawing.Color.White
        Me.pnlBottomBtn.Controls.Add(Me.CmdOk)
        Me.pnlBottomBtn.Controls.Add(Me.CmdCancel)
        Me.pnlBottomBtn.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.pnlBottomBtn.Location = New System.Drawing.Point(0, 480)
        Me.pnlBottomBtn.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.pnlBottomBtn.Name = "pnlBottomBtn"
        Me.pnlBottomBtn.Size = New System.Drawing.Size(438, 54)
        Me.pnlBottomBtn.TabIndex = 10
        '
        'CmdOk
        '
        Me.CmdOk.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CmdOk.BackColor = System.Drawing.SystemColors.Control
        Me.CmdOk.Cursor = System.Windows.Forms.Cursors.Default
        Me.CmdOk.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CmdOk.ForeColor = System.Drawing.SystemColors.ControlText
        Me.CmdOk.Location = New System.Drawing.Point(213, 6)
        Me.CmdOk.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.CmdOk.Name = "CmdOk"
        Me.CmdOk.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.CmdOk.Size = New System.Drawing.Size(102, 40)
        Me.CmdOk.TabIndex = 11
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
        Me.CmdCancel.Location = New System.Drawing.Point(324, 6)
        Me.CmdCancel.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.CmdCancel.Name = "CmdCancel"
        Me.CmdCancel.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.CmdCancel.Size = New System.Drawing.Size(99, 40)
        Me.CmdCancel.TabIndex = 12
        Me.CmdCancel.Text = "&Cancel"
        Me.CmdCancel.UseVisualStyleBackColor = False
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.txtSheetName)
        Me.GroupBox1.Location = New System.Drawing.Point(16, 55)
        Me.GroupBox1.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Padding = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.GroupBox1.Size = New System.Drawing.Size(406, 95)
        Me.GroupBox1.TabIndex = 0
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Sheet Name"
        '
        'txtSheetName
        '
        Me.txtSheetName.Location = New System.Drawing.Point(16, 35)
        Me.txtSheetName.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.txtSheetName.Name = "txtSheetName"
        Me.txtSheetName.Size = New System.Drawing.Size(376, 26)
        Me.txtSheetName.TabIndex = 1
        '
        'GroupBox2
        '
        Me.GroupBox2.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.GroupBox2.Controls.Add(Me.chkDescription)
        Me.GroupBox2.Controls.Add(Me.chkAnalysis1)
        Me.GroupBox2.Controls.Add(Me.chkAnalysis2)
        Me.GroupBox2.Controls.Add(Me.chkAnalysis3)
        Me.GroupBox2.Controls.Add(Me.chkPostingCode)
        Me.GroupBox2.Location = New System.Drawing.Point(16, 245)
        Me.GroupBox2.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Padding = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.GroupBox2.Size = New System.Drawing.Size(406, 226)
        Me.GroupBox2.TabIndex = 4
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "Adjustment Columns"
        '
        'chkDescription
        '
        Me.chkDescription.AutoSize = True
        Me.chkDescription.Location = New System.Drawing.Point(16, 77)
        Me.chkDescription.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.chkDescription.Name = "chkDescription"
        Me.chkDescription.Size = New System.Drawing.Size(115, 24)
        Me.chkDescription.TabIndex = 6
        Me.chkDescription.Text = "Description"
        Me.chkDescription.UseVisualStyleBackColor = True
        '
        'chkAnalysis1
        '
        Me.chkAnalysis1.AutoSize = True
        Me.chkAnalysis1.Location = New System.Drawing.Point(16, 112)
        Me.chkAnalysis1.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.chkAnalysis1.Name = "chkAnalysis1"
        Me.chkAnalysis1.Size = New System.Drawing.Size(106, 24)
        Me.chkAnalysis1.TabIndex = 7
        Me.chkAnalysis1.Text = "Analysis 1"
        Me.chkAnalysis1.UseVisualStyleBackColor = True
        '
        'chkAnalysis2
        '
        Me.chkAnalysis2.AutoSize = True
        Me.chkAnalysis2.Location = New System.Drawing.Point(16, 148)
        Me.chkAnalysis2.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.chkAnalysis2.Name = "chkAnalysis2"
        Me.chkAnalysis2.Size = New System.Drawing.Size(106, 24)
        Me.chkAnalysis2.TabIndex = 8
        Me.chkAnalysis2.Text = "Analysis 2"
        Me.chkAnalysis2.UseVisualStyleBackColor = True
        '
        'chkAnalysis3
        '
        Me.chkAnalysis3.AutoSize = True
        Me.chkAnalysis3.Location = New System.Drawing.Point(16, 183)
        Me.chkAnalysis3.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.chkAnalysis3.Name = "chkAnalysis3"
        Me.chkAnalysis3.Size = New System.Drawing.Size(106, 24)
        Me.chkAnalysis3.TabIndex = 9
        Me.chkAnalysis3.Text = "Analysis 3"
        Me.chkAnalysis3.UseVisualStyleBackColor = True
        '
        'chkPostingCode
        '
        Me.chkPostingCode.AutoSize = True
        Me.chkPostingCode.Location = New System.Drawing.Point(16, 43)
        Me.chkPostingCode.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.chkPostingCode.Name = "chkPostingCode"
        Me.chkPostingCode.Size = New System.Drawing.Size(130, 24)
        Me.chkPostingCode.TabIndex = 5
        Me.chkPostingCode.Text = "Posting Code"
        Me.chkPostingCode.UseVisualStyleBackColor = True
        '
        'GroupBox3
        '
        Me.GroupBox3.Controls.Add(Me.chkSepSheet)
        Me.GroupBox3.Location = New System.Drawing.Point(16, 162)
        Me.GroupBox3.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.GroupBox3.Name = "GroupBox3"
        Me.GroupBox3.Padding = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.GroupBox3.Size = New System.Drawing.Size(406, 72)
        Me.GroupBox3.TabIndex = 2
        Me.GroupBox3.TabStop = False
        '
        'chkSepSheet
        '
        Me.chkSepSheet.AutoSize = True
        Me.chkSepSheet.Location = New System.Drawing.Point(16, 29)
        Me.chkSepSheet.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.chkSepSheet.Name = "chkSepSheet"
        Me.chkSepSheet.Size = New System.Drawing.Size(231, 24)
        Me.chkSepSheet.TabIndex = 3
        Me.chkSepSheet.Text = "Create sheet for each Code"
        Me.chkSepSheet.UseVisualStyleBackColor = True
        '
        'frmSheetName
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(9.0!, 20.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.White
        Me.ClientSize = New System.Drawing.Size(438, 534)
        Me.Controls.Add(Me.GroupBox3)
        Me.Controls.Add(Me.GroupBox2)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.pnlBottomBtn)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.KeyPreview = True
        Me.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmSheetName"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Analyse Sheet Name"
        Me.pnlBottomBtn.ResumeLayout(False)
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox2.PerformLayout()
        Me.GroupBox3.ResumeLayout(False)
        Me.GroupBox3.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents pnlBottomBtn As System.Windows.Forms.Panel
    Public WithEvents CmdOk As System.Windows.Forms.Button
    Public WithEvents CmdCancel As System.Windows.Forms.Button
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents txtSheetName As System.Windows.Forms.TextBox
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents chkPostingCode As System.Windows.Forms.CheckBox
    Friend WithEvents chkDescription As System.Windows.Forms.CheckBox
    Friend WithEvents chkAnalysis1 As System.Windows.Forms.CheckBox
    Friend WithEvents chkAnalysis2 As System.Windows.Forms.CheckBox
    Friend WithEvents chkAnalysis3 As System.Windows.Forms.CheckBox
    Friend WithEvents GroupBox3 As System.Windows.Forms.GroupBox
    Friend WithEvents chkSepSheet As System.Windows.Forms.CheckBox
End Class
