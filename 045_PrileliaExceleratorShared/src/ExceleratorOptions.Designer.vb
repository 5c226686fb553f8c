Namespace Prilelia.Excelerator.Shared
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ExceleratorOptions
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

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.ElementHost1 = New System.Windows.Forms.Integration.ElementHost()
        Me.OptionsConfiguration1 = New Prilelia.Excelerator.Shared.OptionsConfiguration()
        Me.SuspendLayout()
        '
        'ElementHost1
        '
        Me.ElementHost1.Location = New System.Drawing.Point(1, -2)
        Me.ElementHost1.Name = "ElementHost1"
        Me.ElementHost1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ElementHost1.TabIndex = 0
        Me.ElementHost1.Text = "ElementHost1"
        Me.ElementHost1.Child = Me.OptionsConfiguration1
        '
        'ExceleratorOptions
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(455, 362)
        Me.ControlBox = False
        Me.pnlContents.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlContents.Controls.Add(Me.ElementHost1)
        Me.Name = "ExceleratorOptions"
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents ElementHost1 As Windows.Forms.Integration.ElementHost
    Friend OptionsConfiguration1 As Prilelia.Excelerator.Shared.OptionsConfiguration
End Class
End Namespace
