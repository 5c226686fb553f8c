Namespace Prilelia.Excelerator.Sage200.Finance.Forms
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class LedgerAllocationForm
    Inherits Global.Prilelia.Excelerator.Forms.ExceleratorBaseForm

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso component IsNot Nothing Then
                component.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private component As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.ElementHost = New System.Windows.Forms.Integration.ElementHost()
        Me.AllocationControl = New Prilelia.Excelerator.Sage200.Finance.Controls.LedgerAllocationControl()
        Me.pnlContents.SuspendLayout()
        Me.pnlHeading.SuspendLayout()
        Me.SuspendLayout()
        '
        'pnlContents
        '
        Me.pnlContents.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.pnlContents.Controls.Add(Me.ElementHost)
        Me.pnlContents.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlContents.Location = New System.Drawing.Point(0, 30)
        Me.pnlContents.Size = New System.Drawing.Size(953, 370)
        '
        'pnlHeading
        '
        Me.pnlHeading.Size = New System.Drawing.Size(953, 30)
        '
        'ElementHost
        '
        Me.ElementHost.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ElementHost.Location = New System.Drawing.Point(0, 0)
        Me.ElementHost.Name = "ElementHost1"
        Me.ElementHost.Size = New System.Drawing.Size(953, 370)
        Me.ElementHost.TabIndex = 0
        Me.ElementHost.Text = "ElementHost"
        Me.ElementHost.Child = Me.AllocationControl
        '
        'LedgerAllocationForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(953, 400)
        Me.Name = "LedgerAllocationForm"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.pnlContents.ResumeLayout(False)
        Me.pnlHeading.ResumeLayout(False)
        Me.pnlHeading.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents ElementHost As System.Windows.Forms.Integration.ElementHost
    Friend AllocationControl As Excelerator.Sage200.Finance.Controls.LedgerAllocationControl
End Class
End Namespace
