Imports System.ComponentModel

Namespace Prilelia.Excelerator.Shared
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class OptionForm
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
    Private components As IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.ElementHost1 = New System.Windows.Forms.Integration.ElementHost()
        Me.ctlUserOptions = New Prilelia.Excelerator.Shared.UserControls.Configuration.UserOptions()
        Me.pnlContents.SuspendLayout()
        Me.pnlHeading.SuspendLayout()
        Me.SuspendLayout()
        '
        'pnlContents
        '
        Me.pnlContents.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.pnlContents.Controls.Add(Me.ElementHost1)
        Me.pnlContents.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlContents.Location = New System.Drawing.Point(0, 37)
        Me.pnlContents.Margin = New System.Windows.Forms.Padding(5, 5, 5, 5)
        Me.pnlContents.Size = New System.Drawing.Size(515, 409)
        '
        'pnlHeading
        '
        Me.pnlHeading.Size = New System.Drawing.Size(515, 37)
        '
        'ElementHost1
        '
        Me.ElementHost1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ElementHost1.Location = New System.Drawing.Point(0, 0)
        Me.ElementHost1.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.ElementHost1.Name = "ElementHost1"
        Me.ElementHost1.Size = New System.Drawing.Size(515, 409)
        Me.ElementHost1.TabIndex = 0
        Me.ElementHost1.Text = "ElementHost1"
        Me.ElementHost1.Child = Me.ctlUserOptions
        '
        'OptionForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(8.0!, 16.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(515, 446)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Sizable
        Me.Margin = New System.Windows.Forms.Padding(5, 5, 5, 5)
        Me.Name = "OptionForm"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.pnlContents.ResumeLayout(False)
        Me.pnlHeading.ResumeLayout(False)
        Me.pnlHeading.PerformLayout()
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents ElementHost1 As System.Windows.Forms.Integration.ElementHost
    Friend ctlUserOptions As Prilelia.Excelerator.Shared.UserControls.Configuration.UserOptions
End Class
End Namespace
