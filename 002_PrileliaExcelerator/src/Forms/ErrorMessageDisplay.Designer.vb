Namespace Prilelia.Excelerator.Forms
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ErrorMessageDisplay
    Inherits ExceleratorBaseForm

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal Disposing As Boolean)
        If Disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(Disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Public ToolTip1 As System.Windows.Forms.ToolTip

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ErrorMessageDisplay))
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.ErrorDisplay1 = New Prilelia.Excelerator.UserControls.ErrorDisplay()
        Me.pnlContents.SuspendLayout()
        Me.pnlHeading.SuspendLayout()
        Me.SuspendLayout()
        '
        'pnlContents
        '
        Me.pnlContents.AutoSize = True
        Me.pnlContents.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.pnlContents.Controls.Add(Me.ErrorDisplay1)
        Me.pnlContents.Size = New System.Drawing.Size(457, 421)
        '
        'pnlHeading
        '
        Me.pnlHeading.Size = New System.Drawing.Size(489, 30)
        '
        'ErrorDisplay1
        '
        Me.ErrorDisplay1.AutoSize = True
        Me.ErrorDisplay1.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.ErrorDisplay1.BackgroundImage = CType(resources.GetObject("ErrorDisplay1.BackgroundImage"), System.Drawing.Image)
        Me.ErrorDisplay1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.ErrorDisplay1.Location = New System.Drawing.Point(0, 0)
        Me.ErrorDisplay1.Name = "ErrorDisplay1"
        Me.ErrorDisplay1.OKSelectedHandler = Nothing
        Me.ErrorDisplay1.Size = New System.Drawing.Size(454, 418)
        Me.ErrorDisplay1.TabIndex = 0
        '
        'ErrorMessageDisplay
        '
        Me.Location = New System.Drawing.Point(184, 250)
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.TopMost = True
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.ClientSize = New System.Drawing.Size(489, 460)
        Me.Name = "ErrorMessageDisplay"
        Me.pnlContents.ResumeLayout(False)
        Me.pnlContents.PerformLayout()
        Me.pnlHeading.ResumeLayout(False)
        Me.pnlHeading.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Public WithEvents ErrorDisplay1 As Global.Prilelia.Excelerator.UserControls.ErrorDisplay
End Class
End Namespace
