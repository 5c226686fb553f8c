Namespace Prilelia.Excelerator.Sage200.Invoicing.Forms
    <Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
    Partial Class PrintForm
        Inherits Prilelia.Excelerator.Forms.ExceleratorBaseForm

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

        <System.Diagnostics.DebuggerStepThrough()> _
        Private Sub InitializeComponent()
            Me.ElementHost1 = New System.Windows.Forms.Integration.ElementHost()
            Me.PrintControl1 = New Prilelia.Excelerator.Sage200.Invoicing.Controls.PrintControl()
            Me.pnlContents.SuspendLayout()
            Me.pnlHeading.SuspendLayout()
            Me.SuspendLayout()
            '
            'pnlContents
            '
            Me.pnlContents.Anchor = System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Top
            Me.pnlContents.Controls.Add(Me.ElementHost1)
            Me.pnlContents.Dock = System.Windows.Forms.DockStyle.Fill
            Me.pnlContents.Location = New System.Drawing.Point(0, 30)
            Me.pnlContents.Size = New System.Drawing.Size(646, 370)
            '
            'pnlHeading
            '
            Me.pnlHeading.Size = New System.Drawing.Size(646, 30)
            '
            'ElementHost1
            '
            Me.ElementHost1.Dock = System.Windows.Forms.DockStyle.Fill
            Me.ElementHost1.Location = New System.Drawing.Point(0, 0)
            Me.ElementHost1.Name = "ElementHost1"
            Me.ElementHost1.Size = New System.Drawing.Size(646, 370)
            Me.ElementHost1.TabIndex = 0
            Me.ElementHost1.Text = "ElementHost1"
            Me.ElementHost1.Child = Me.PrintControl1
            '
            'PrintForm
            '
            Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
            Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
            Me.ClientSize = New System.Drawing.Size(646, 400)
            Me.Name = "PrintForm"
            Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
            Me.pnlContents.ResumeLayout(False)
            Me.pnlHeading.ResumeLayout(False)
            Me.pnlHeading.PerformLayout()
            Me.ResumeLayout(False)

        End Sub

        Friend WithEvents ElementHost1 As System.Windows.Forms.Integration.ElementHost
        Friend PrintControl1 As Prilelia.Excelerator.Sage200.Invoicing.Controls.PrintControl

    End Class
End Namespace
