<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class MasterConnection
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(MasterConnection))
        Me.MasterConnectionExt1 = New Prilelia.Excelerator.IxleVo.Standard.UserControls.MasterConnectionExt()
        Me.pnlContents.SuspendLayout()
        Me.pnlHeading.SuspendLayout()
        Me.SuspendLayout()
        '
        'pnlContents
        '
        Me.pnlContents.Controls.Add(Me.MasterConnectionExt1)
        Me.pnlContents.Size = New System.Drawing.Size(497, 224)
        '
        'pnlHeading
        '
        Me.pnlHeading.BackgroundImage = CType(resources.GetObject("pnlHeading.BackgroundImage"), System.Drawing.Image)
        Me.pnlHeading.Size = New System.Drawing.Size(497, 30)
        '
        'MasterConnectionExt1
        '
        Me.MasterConnectionExt1.AutoSize = True
        Me.MasterConnectionExt1.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.MasterConnectionExt1.BackColor = System.Drawing.SystemColors.Control
        Me.MasterConnectionExt1.CtlBackColor = -2147483633
        Me.MasterConnectionExt1.CtlEnabled = True
        Me.MasterConnectionExt1.DataChanged = False
        Me.MasterConnectionExt1.ExitHandler = Nothing
        Me.MasterConnectionExt1.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.MasterConnectionExt1.Location = New System.Drawing.Point(0, 0)
        Me.MasterConnectionExt1.Name = "MasterConnectionExt1"
        Me.MasterConnectionExt1.OKHandler = Nothing
        Me.MasterConnectionExt1.ShowConnection = False
        Me.MasterConnectionExt1.Size = New System.Drawing.Size(481, 376)
        Me.MasterConnectionExt1.TabIndex = 0
        '
        'MasterConnection
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.BackgroundImage = CType(resources.GetObject("$this.BackgroundImage"), System.Drawing.Image)
        Me.ClientSize = New System.Drawing.Size(497, 255)
        Me.Name = "MasterConnection"
        Me.pnlContents.ResumeLayout(False)
        Me.pnlContents.PerformLayout()
        Me.pnlHeading.ResumeLayout(False)
        Me.pnlHeading.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents MasterConnectionExt1 As Prilelia.Excelerator.IxleVo.Standard.UserControls.MasterConnectionExt
End Class
