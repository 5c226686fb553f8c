Namespace UserControls
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class SageConnectionEntry
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal Disposing As Boolean)
        If Disposing Then
            UserControl_Terminate()
            If Not (components Is Nothing) Then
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
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.ToolTipMain = New System.Windows.Forms.ToolTip(Me.components)
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel()
        Me.pnlSQLOwner = New System.Windows.Forms.Panel()
        Me.txtSQLOwner = New System.Windows.Forms.TextBox()
        Me.lblSQLOwner = New System.Windows.Forms.Label()
        Me.chkShowAdvanced = New System.Windows.Forms.CheckBox()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.lblEntryPrompt = New System.Windows.Forms.Label()
        Me.ConnectionDetails = New Prilelia.Excelerator.IxleVo.Standard.UserControls.DBDetailsEntry()
        Me.DbModules1 = New Prilelia.Excelerator.IxleVo.Standard.UserControls.DBModulesEntry()
        Me.ButtonPanel1 = New Prilelia.Excelerator.Standard.UserControls.ButtonPanel()
        Me.TableLayoutPanel1.SuspendLayout()
        Me.pnlSQLOwner.SuspendLayout()
        Me.Panel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'TableLayoutPanel1
        '
        Me.TableLayoutPanel1.AutoSize = True
        Me.TableLayoutPanel1.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.TableLayoutPanel1.ColumnCount = 2
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.TableLayoutPanel1.Controls.Add(Me.ConnectionDetails, 0, 1)
        Me.TableLayoutPanel1.Controls.Add(Me.pnlSQLOwner, 0, 3)
        Me.TableLayoutPanel1.Controls.Add(Me.DbModules1, 0, 4)
        Me.TableLayoutPanel1.Controls.Add(Me.chkShowAdvanced, 0, 2)
        Me.TableLayoutPanel1.Controls.Add(Me.Panel1, 0, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.ButtonPanel1, 1, 1)
        Me.TableLayoutPanel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel1.GrowStyle = System.Windows.Forms.TableLayoutPanelGrowStyle.FixedSize
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(0, 0)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        Me.TableLayoutPanel1.RowCount = 5
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 40.0!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 240.0!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 23.0!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 89.0!))
        Me.TableLayoutPanel1.Size = New System.Drawing.Size(613, 435)
        Me.TableLayoutPanel1.TabIndex = 52
        '
        'pnlSQLOwner
        '
        Me.pnlSQLOwner.AutoSize = True
        Me.pnlSQLOwner.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.pnlSQLOwner.BackColor = System.Drawing.SystemColors.Control
        Me.TableLayoutPanel1.SetColumnSpan(Me.pnlSQLOwner, 2)
        Me.pnlSQLOwner.Controls.Add(Me.txtSQLOwner)
        Me.pnlSQLOwner.Controls.Add(Me.lblSQLOwner)
        Me.pnlSQLOwner.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlSQLOwner.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.pnlSQLOwner.ForeColor = System.Drawing.SystemColors.ControlText
        Me.pnlSQLOwner.Location = New System.Drawing.Point(3, 306)
        Me.pnlSQLOwner.Name = "pnlSQLOwner"
        Me.pnlSQLOwner.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.pnlSQLOwner.Size = New System.Drawing.Size(607, 37)
        Me.pnlSQLOwner.TabIndex = 59
        '
        'txtSQLOwner
        '
        Me.txtSQLOwner.AcceptsReturn = True
        Me.txtSQLOwner.BackColor = System.Drawing.SystemColors.Window
        Me.txtSQLOwner.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtSQLOwner.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtSQLOwner.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtSQLOwner.Location = New System.Drawing.Point(83, 8)
        Me.txtSQLOwner.MaxLength = 0
        Me.txtSQLOwner.Name = "txtSQLOwner"
        Me.txtSQLOwner.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtSQLOwner.Size = New System.Drawing.Size(176, 26)
        Me.txtSQLOwner.TabIndex = 52
        '
        'lblSQLOwner
        '
        Me.lblSQLOwner.BackColor = System.Drawing.SystemColors.Control
        Me.lblSQLOwner.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblSQLOwner.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblSQLOwner.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblSQLOwner.Location = New System.Drawing.Point(4, 11)
        Me.lblSQLOwner.Name = "lblSQLOwner"
        Me.lblSQLOwner.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblSQLOwner.Size = New System.Drawing.Size(73, 15)
        Me.lblSQLOwner.TabIndex = 53
        Me.lblSQLOwner.Text = "SQL Owner"
        '
        'chkShowAdvanced
        '
        Me.chkShowAdvanced.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.chkShowAdvanced.AutoSize = True
        Me.TableLayoutPanel1.SetColumnSpan(Me.chkShowAdvanced, 2)
        Me.chkShowAdvanced.Location = New System.Drawing.Point(461, 283)
        Me.chkShowAdvanced.Name = "chkShowAdvanced"
        Me.chkShowAdvanced.Size = New System.Drawing.Size(149, 17)
        Me.chkShowAdvanced.TabIndex = 14
        Me.chkShowAdvanced.Text = "Show Advanced"
        Me.chkShowAdvanced.UseVisualStyleBackColor = True
        '
        'Panel1
        '
        Me.TableLayoutPanel1.SetColumnSpan(Me.Panel1, 2)
        Me.Panel1.Controls.Add(Me.lblEntryPrompt)
        Me.Panel1.Location = New System.Drawing.Point(3, 3)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(475, 20)
        Me.Panel1.TabIndex = 61
        '
        'lblEntryPrompt
        '
        Me.lblEntryPrompt.AutoSize = True
        Me.lblEntryPrompt.Font = New System.Drawing.Font("Tahoma", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblEntryPrompt.Location = New System.Drawing.Point(6, 3)
        Me.lblEntryPrompt.Name = "lblEntryPrompt"
        Me.lblEntryPrompt.Size = New System.Drawing.Size(361, 23)
        Me.lblEntryPrompt.TabIndex = 57
        Me.lblEntryPrompt.Text = "Enter the Sage Company database details"
        '
        'ConnectionDetails
        '
        Me.ConnectionDetails.BackColor = System.Drawing.SystemColors.Control
        Me.ConnectionDetails.CtlBackColor = -2147483633
        Me.ConnectionDetails.DatabaseTypeChangedHandler = Nothing
        Me.ConnectionDetails.Location = New System.Drawing.Point(3, 29)
        Me.ConnectionDetails.Name = "ConnectionDetails"
        Me.ConnectionDetails.Size = New System.Drawing.Size(395, 230)
        Me.ConnectionDetails.TabIndex = 16
        '
        'DbModules1
        '
        Me.DbModules1.AutoSize = True
        Me.DbModules1.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.TableLayoutPanel1.SetColumnSpan(Me.DbModules1, 2)
        Me.DbModules1.Location = New System.Drawing.Point(2, 348)
        Me.DbModules1.Margin = New System.Windows.Forms.Padding(2)
        Me.DbModules1.Name = "DbModules1"
        Me.DbModules1.Size = New System.Drawing.Size(609, 69)
        Me.DbModules1.TabIndex = 0
        '
        'ButtonPanel1
        '
        Me.ButtonPanel1.Location = New System.Drawing.Point(407, 44)
        Me.ButtonPanel1.Name = "ButtonPanel1"
        Me.ButtonPanel1.Size = New System.Drawing.Size(90, 220)
        Me.ButtonPanel1.TabIndex = 62
        '
        'SageConnectionEntry
        '
        Me.AutoSize = True
        Me.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.Controls.Add(Me.TableLayoutPanel1)
        Me.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Name = "SageConnectionEntry"
        Me.Size = New System.Drawing.Size(613, 435)
        Me.TableLayoutPanel1.ResumeLayout(False)
        Me.TableLayoutPanel1.PerformLayout()
        Me.pnlSQLOwner.ResumeLayout(False)
        Me.pnlSQLOwner.PerformLayout()
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents chkShowAdvanced As CheckBox
    Friend WithEvents TableLayoutPanel1 As TableLayoutPanel
    Friend WithEvents ConnectionDetails As DBDetailsEntry
    Friend WithEvents DbModules1 As DBModulesEntry
    Friend WithEvents pnlSQLOwner As Panel
    Friend WithEvents txtSQLOwner As TextBox
    Friend WithEvents lblSQLOwner As Label
    Friend WithEvents Panel1 As Panel
    Friend WithEvents lblEntryPrompt As Label
    Friend WithEvents ButtonPanel1 As Prilelia.Excelerator.Standard.UserControls.ButtonPanel
End Class
End Namespace
