Namespace Prilelia.Excelerator.UserControls
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ErrorDisplay
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ErrorDisplay))
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel()
        Me.pnlEmailButtons = New System.Windows.Forms.Panel()
        Me.btnCopy = New System.Windows.Forms.Button()
        Me.cmdEmail = New System.Windows.Forms.Button()
        Me.txtExtra = New System.Windows.Forms.TextBox()
        Me.pnlButtons = New System.Windows.Forms.Panel()
        Me.txtMainMessage = New System.Windows.Forms.TextBox()
        Me.lblErr = New System.Windows.Forms.Label()
        Me.pnlErrorNumber = New System.Windows.Forms.Panel()
        Me.btnHelp = New System.Windows.Forms.Button()
        Me.chkShowDetail = New System.Windows.Forms.CheckBox()
        Me.lblLineOrErrorNumber = New System.Windows.Forms.Label()
        Me.btnClose = New System.Windows.Forms.Button()
        Me.txtContext = New System.Windows.Forms.TextBox()
        Me.TableLayoutPanel1.SuspendLayout()
        Me.pnlEmailButtons.SuspendLayout()
        Me.pnlErrorNumber.SuspendLayout()
        Me.SuspendLayout()
        '
        'TableLayoutPanel1
        '
        Me.TableLayoutPanel1.AutoSize = True
        Me.TableLayoutPanel1.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.TableLayoutPanel1.BackColor = System.Drawing.SystemColors.Window
        Me.TableLayoutPanel1.ColumnCount = 1
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.TableLayoutPanel1.Controls.Add(Me.pnlEmailButtons, 0, 6)
        Me.TableLayoutPanel1.Controls.Add(Me.txtExtra, 0, 5)
        Me.TableLayoutPanel1.Controls.Add(Me.pnlButtons, 0, 4)
        Me.TableLayoutPanel1.Controls.Add(Me.txtMainMessage, 0, 1)
        Me.TableLayoutPanel1.Controls.Add(Me.lblErr, 0, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.pnlErrorNumber, 0, 3)
        Me.TableLayoutPanel1.Controls.Add(Me.txtContext, 0, 2)
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(0, 0)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        Me.TableLayoutPanel1.RowCount = 7
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel1.Size = New System.Drawing.Size(452, 394)
        Me.TableLayoutPanel1.TabIndex = 0
        '
        'pnlEmailButtons
        '
        Me.pnlEmailButtons.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.pnlEmailButtons.BackColor = System.Drawing.SystemColors.Window
        Me.pnlEmailButtons.Controls.Add(Me.btnCopy)
        Me.pnlEmailButtons.Controls.Add(Me.cmdEmail)
        Me.pnlEmailButtons.Location = New System.Drawing.Point(0, 361)
        Me.pnlEmailButtons.Margin = New System.Windows.Forms.Padding(0)
        Me.pnlEmailButtons.Name = "pnlEmailButtons"
        Me.pnlEmailButtons.Size = New System.Drawing.Size(452, 33)
        Me.pnlEmailButtons.TabIndex = 10
        '
        'btnCopy
        '
        Me.btnCopy.BackColor = System.Drawing.SystemColors.Control
        Me.btnCopy.Cursor = System.Windows.Forms.Cursors.Default
        Me.btnCopy.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnCopy.ForeColor = System.Drawing.SystemColors.ControlText
        Me.btnCopy.Image = Global.My.Resources.Resources.clipboard__Custom_
        Me.btnCopy.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnCopy.Location = New System.Drawing.Point(380, 3)
        Me.btnCopy.Name = "btnCopy"
        Me.btnCopy.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.btnCopy.Size = New System.Drawing.Size(69, 27)
        Me.btnCopy.TabIndex = 6
        Me.btnCopy.Text = "Copy"
        Me.btnCopy.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.btnCopy.UseVisualStyleBackColor = False
        '
        'cmdEmail
        '
        Me.cmdEmail.BackColor = System.Drawing.SystemColors.Control
        Me.cmdEmail.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdEmail.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdEmail.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdEmail.Image = CType(resources.GetObject("cmdEmail.Image"), System.Drawing.Image)
        Me.cmdEmail.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.cmdEmail.Location = New System.Drawing.Point(308, 3)
        Me.cmdEmail.Name = "cmdEmail"
        Me.cmdEmail.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdEmail.Size = New System.Drawing.Size(69, 27)
        Me.cmdEmail.TabIndex = 7
        Me.cmdEmail.Text = "&Email"
        Me.cmdEmail.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.cmdEmail.UseVisualStyleBackColor = False
        '
        'txtExtra
        '
        Me.txtExtra.AcceptsReturn = True
        Me.txtExtra.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtExtra.BackColor = System.Drawing.SystemColors.Window
        Me.txtExtra.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtExtra.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtExtra.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtExtra.Location = New System.Drawing.Point(3, 168)
        Me.txtExtra.MaxLength = 0
        Me.txtExtra.Multiline = True
        Me.txtExtra.Name = "txtExtra"
        Me.txtExtra.ReadOnly = True
        Me.txtExtra.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtExtra.ScrollBars = System.Windows.Forms.ScrollBars.Both
        Me.txtExtra.Size = New System.Drawing.Size(446, 190)
        Me.txtExtra.TabIndex = 9
        Me.txtExtra.TabStop = False
        Me.txtExtra.Text = "Extra Information"
        '
        'pnlButtons
        '
        Me.pnlButtons.AutoSize = True
        Me.pnlButtons.BackColor = System.Drawing.SystemColors.Window
        Me.pnlButtons.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlButtons.Location = New System.Drawing.Point(0, 165)
        Me.pnlButtons.Margin = New System.Windows.Forms.Padding(0)
        Me.pnlButtons.Name = "pnlButtons"
        Me.pnlButtons.Size = New System.Drawing.Size(452, 1)
        Me.pnlButtons.TabIndex = 7
        '
        'txtMainMessage
        '
        Me.txtMainMessage.AcceptsReturn = True
        Me.txtMainMessage.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtMainMessage.BackColor = System.Drawing.SystemColors.Window
        Me.txtMainMessage.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.txtMainMessage.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtMainMessage.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtMainMessage.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtMainMessage.Location = New System.Drawing.Point(3, 28)
        Me.txtMainMessage.MaxLength = 0
        Me.txtMainMessage.Multiline = True
        Me.txtMainMessage.Name = "txtMainMessage"
        Me.txtMainMessage.ReadOnly = True
        Me.txtMainMessage.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtMainMessage.Size = New System.Drawing.Size(446, 78)
        Me.txtMainMessage.TabIndex = 6
        Me.txtMainMessage.TabStop = False
        Me.txtMainMessage.Text = "Error Message"
        Me.txtMainMessage.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'lblErr
        '
        Me.lblErr.BackColor = System.Drawing.Color.Transparent
        Me.lblErr.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblErr.Font = New System.Drawing.Font("Tahoma", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblErr.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblErr.Location = New System.Drawing.Point(3, 0)
        Me.lblErr.Name = "lblErr"
        Me.lblErr.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblErr.Size = New System.Drawing.Size(274, 25)
        Me.lblErr.TabIndex = 5
        '
        'pnlErrorNumber
        '
        Me.pnlErrorNumber.BackColor = System.Drawing.SystemColors.Window
        Me.pnlErrorNumber.Controls.Add(Me.btnHelp)
        Me.pnlErrorNumber.Controls.Add(Me.chkShowDetail)
        Me.pnlErrorNumber.Controls.Add(Me.lblLineOrErrorNumber)
        Me.pnlErrorNumber.Controls.Add(Me.btnClose)
        Me.pnlErrorNumber.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlErrorNumber.Location = New System.Drawing.Point(0, 140)
        Me.pnlErrorNumber.Margin = New System.Windows.Forms.Padding(0)
        Me.pnlErrorNumber.Name = "pnlErrorNumber"
        Me.pnlErrorNumber.Size = New System.Drawing.Size(452, 25)
        Me.pnlErrorNumber.TabIndex = 11
        '
        'btnHelp
        '
        Me.btnHelp.BackColor = System.Drawing.SystemColors.Control
        Me.btnHelp.CausesValidation = False
        Me.btnHelp.Cursor = System.Windows.Forms.Cursors.Default
        Me.btnHelp.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnHelp.ForeColor = System.Drawing.SystemColors.ControlText
        Me.btnHelp.Image = Global.My.Resources.Resources.helpIco1
        Me.btnHelp.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnHelp.Location = New System.Drawing.Point(292, 1)
        Me.btnHelp.Name = "btnHelp"
        Me.btnHelp.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.btnHelp.Size = New System.Drawing.Size(69, 25)
        Me.btnHelp.TabIndex = 12
        Me.btnHelp.Text = "Help"
        Me.btnHelp.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.btnHelp.UseVisualStyleBackColor = False
        '
        'chkShowDetail
        '
        Me.chkShowDetail.AutoSize = True
        Me.chkShowDetail.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkShowDetail.Location = New System.Drawing.Point(15, 4)
        Me.chkShowDetail.Name = "chkShowDetail"
        Me.chkShowDetail.Size = New System.Drawing.Size(91, 18)
        Me.chkShowDetail.TabIndex = 1
        Me.chkShowDetail.Text = "Show Detail"
        Me.chkShowDetail.UseVisualStyleBackColor = True
        '
        'lblLineOrErrorNumber
        '
        Me.lblLineOrErrorNumber.AutoSize = True
        Me.lblLineOrErrorNumber.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblLineOrErrorNumber.Location = New System.Drawing.Point(186, 6)
        Me.lblLineOrErrorNumber.Name = "lblLineOrErrorNumber"
        Me.lblLineOrErrorNumber.Size = New System.Drawing.Size(80, 14)
        Me.lblLineOrErrorNumber.TabIndex = 10
        Me.lblLineOrErrorNumber.Text = "Error Number"
        Me.lblLineOrErrorNumber.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'btnClose
        '
        Me.btnClose.BackColor = System.Drawing.SystemColors.Control
        Me.btnClose.CausesValidation = False
        Me.btnClose.Cursor = System.Windows.Forms.Cursors.Default
        Me.btnClose.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnClose.ForeColor = System.Drawing.SystemColors.ControlText
        Me.btnClose.Image = Global.My.Resources.Resources.close
        Me.btnClose.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnClose.Location = New System.Drawing.Point(367, 0)
        Me.btnClose.Name = "btnClose"
        Me.btnClose.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.btnClose.Size = New System.Drawing.Size(69, 25)
        Me.btnClose.TabIndex = 0
        Me.btnClose.Text = "Close"
        Me.btnClose.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.btnClose.UseVisualStyleBackColor = False
        '
        'txtContext
        '
        Me.txtContext.BackColor = System.Drawing.SystemColors.Window
        Me.txtContext.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.txtContext.Font = New System.Drawing.Font("Tahoma", 9.75!)
        Me.txtContext.Location = New System.Drawing.Point(3, 112)
        Me.txtContext.Multiline = True
        Me.txtContext.Name = "txtContext"
        Me.txtContext.ReadOnly = True
        Me.txtContext.Size = New System.Drawing.Size(446, 25)
        Me.txtContext.TabIndex = 12
        Me.txtContext.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'ErrorDisplay
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.Controls.Add(Me.TableLayoutPanel1)
        Me.Name = "ErrorDisplay"
        Me.Size = New System.Drawing.Size(452, 417)
        Me.TableLayoutPanel1.ResumeLayout(False)
        Me.TableLayoutPanel1.PerformLayout()
        Me.pnlEmailButtons.ResumeLayout(False)
        Me.pnlErrorNumber.ResumeLayout(False)
        Me.pnlErrorNumber.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Public WithEvents lblErr As System.Windows.Forms.Label
    Public WithEvents txtMainMessage As System.Windows.Forms.TextBox
    Public WithEvents btnClose As System.Windows.Forms.Button
    Public WithEvents txtExtra As System.Windows.Forms.TextBox
    Friend WithEvents pnlErrorNumber As System.Windows.Forms.Panel
    Friend WithEvents pnlEmailButtons As System.Windows.Forms.Panel
    Friend WithEvents pnlExtra As System.Windows.Forms.Panel
    Public WithEvents btnCopy As System.Windows.Forms.Button
    Public WithEvents cmdEmail As System.Windows.Forms.Button
    Public WithEvents txtContext As System.Windows.Forms.TextBox
    Public WithEvents chkShowDetail As System.Windows.Forms.CheckBox
    Public WithEvents TableLayoutPanel1 As System.Windows.Forms.TableLayoutPanel
    Protected WithEvents pnlButtons As System.Windows.Forms.Panel
    Public WithEvents lblLineOrErrorNumber As System.Windows.Forms.Label
    Public WithEvents btnHelp As System.Windows.Forms.Button
End Class
End Namespace
