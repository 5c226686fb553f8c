Namespace Forms
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ConnectionEntry
    Inherits Prilelia.Excelerator.Forms.ExceleratorBaseForm

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ConnectionEntry))
        Me.MenuStrip1 = New System.Windows.Forms.MenuStrip()
        Me.MasterConnnectionToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.UseMasterToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ConfigureToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.CompanySelection1 = New Prilelia.Excelerator.IxleVo.Standard.UserControls.CompanySelectionExt()
        Me.SageConnection1 = New Prilelia.Excelerator.IxleVo.Standard.UserControls.SageConnectionExt()
        Me.pnlContents.SuspendLayout()
        Me.MenuStrip1.SuspendLayout()
        Me.SuspendLayout()
        '
        'pnlContents
        '
        Me.pnlContents.Controls.Add(Me.CompanySelection1)
        Me.pnlContents.Controls.Add(Me.SageConnection1)
        Me.pnlContents.Controls.Add(Me.MenuStrip1)
        Me.pnlContents.Size = New System.Drawing.Size(479, 397)
        '
        'MenuStrip1
        '
        Me.MenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.MasterConnnectionToolStripMenuItem})
        Me.MenuStrip1.Location = New System.Drawing.Point(0, 0)
        Me.MenuStrip1.Name = "MenuStrip1"
        Me.MenuStrip1.Size = New System.Drawing.Size(479, 24)
        Me.MenuStrip1.TabIndex = 0
        Me.MenuStrip1.Text = "MenuStrip1"
        '
        'MasterConnnectionToolStripMenuItem
        '
        Me.MasterConnnectionToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.UseMasterToolStripMenuItem, Me.ConfigureToolStripMenuItem})
        Me.MasterConnnectionToolStripMenuItem.Name = "MasterConnnectionToolStripMenuItem"
        Me.MasterConnnectionToolStripMenuItem.Size = New System.Drawing.Size(127, 20)
        Me.MasterConnnectionToolStripMenuItem.Text = "Master Connnection"
        '
        'UseMasterToolStripMenuItem
        '
        Me.UseMasterToolStripMenuItem.CheckOnClick = True
        Me.UseMasterToolStripMenuItem.Name = "UseMasterToolStripMenuItem"
        Me.UseMasterToolStripMenuItem.Size = New System.Drawing.Size(132, 22)
        Me.UseMasterToolStripMenuItem.Text = "Use Master"
        '
        'ConfigureToolStripMenuItem
        '
        Me.ConfigureToolStripMenuItem.Name = "ConfigureToolStripMenuItem"
        Me.ConfigureToolStripMenuItem.Size = New System.Drawing.Size(132, 22)
        Me.ConfigureToolStripMenuItem.Text = "Configure"
        '
        'CompanySelection1
        '
        Me.CompanySelection1.AutoSize = True
        Me.CompanySelection1.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.CompanySelection1.BackColor = System.Drawing.SystemColors.Control
        Me.CompanySelection1.CtlBackColor = -2147483633
        Me.CompanySelection1.CtlEnabled = True
        Me.CompanySelection1.ExitHandler = Nothing
        Me.CompanySelection1.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CompanySelection1.Location = New System.Drawing.Point(0, 27)
        Me.CompanySelection1.Name = "CompanySelection1"
        Me.CompanySelection1.OKHandler = Nothing
        Me.CompanySelection1.Size = New System.Drawing.Size(491, 54)
        Me.CompanySelection1.TabIndex = 2
        Me.CompanySelection1.TestConnectionHandler = Nothing
        '
        'SageConnection1
        '
        Me.SageConnection1.AutoSize = True
        Me.SageConnection1.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.SageConnection1.BackColor = System.Drawing.SystemColors.Control
        Me.SageConnection1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.SageConnection1.CtlBackColor = -2147483633
        Me.SageConnection1.CtlEnabled = True
        Me.SageConnection1.DataChanged = False
        Me.SageConnection1.ExitHandler = Nothing
        Me.SageConnection1.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.SageConnection1.Location = New System.Drawing.Point(2, 21)
        Me.SageConnection1.Name = "SageConnection1"
        Me.SageConnection1.OKHandler = Nothing
        Me.SageConnection1.ShowAdvanced = False
        Me.SageConnection1.ShowConnection = False
        Me.SageConnection1.Size = New System.Drawing.Size(485, 433)
        Me.SageConnection1.TabIndex = 1
        Me.SageConnection1.TestConnectionHandler = Nothing
        '
        'ConnectionEntry
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.BackgroundImage = CType(resources.GetObject("$this.BackgroundImage"), System.Drawing.Image)
        Me.ClientSize = New System.Drawing.Size(479, 428)
        Me.Name = "ConnectionEntry"
        Me.pnlContents.ResumeLayout(False)
        Me.pnlContents.PerformLayout()
        Me.MenuStrip1.ResumeLayout(False)
        Me.MenuStrip1.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents SageConnection1 As Prilelia.Excelerator.IxleVo.Standard.UserControls.SageConnectionExt
    Friend WithEvents MenuStrip1 As System.Windows.Forms.MenuStrip
    Friend WithEvents CompanySelection1 As Prilelia.Excelerator.IxleVo.Standard.UserControls.CompanySelectionExt
    Friend WithEvents MasterConnnectionToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents UseMasterToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ConfigureToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
End Class
End Namespace
