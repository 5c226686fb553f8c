Namespace Prilelia.Excelerator.Shared.UserControls
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ExitButton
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
        Me.cmbExit = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'cmbExit
        '
        Me.cmbExit.BackColor = System.Drawing.SystemColors.Control
        Me.cmbExit.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmbExit.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmbExit.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmbExit.Image = My.Resources.Resources.exit_1
        Me.cmbExit.Location = New System.Drawing.Point(0, 0)
        Me.cmbExit.Name = "cmbExit"
        Me.cmbExit.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmbExit.Size = New System.Drawing.Size(69, 50)
        Me.cmbExit.TabIndex = 55
        Me.cmbExit.Text = "Exit"
        Me.cmbExit.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        Me.cmbExit.UseVisualStyleBackColor = False
        '
        'ExitButton
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.AutoSize = True
        Me.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.Controls.Add(Me.cmbExit)
        Me.Name = "ExitButton"
        Me.Size = New System.Drawing.Size(69, 50)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents cmbExit As System.Windows.Forms.Button

End Class
End Namespace
