<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class DownloadPosted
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
        Me.DownPosted1 = New Prilelia.Excelerator.NLJournals2.DownloadPostedControl()
        Me.SuspendLayout()
        '
        'pnlContents
        '
        Me.pnlContents.AutoSize = True
        Me.pnlContents.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.pnlContents.Controls.Add(Me.ElementHost1)
        '
        'ElementHost1
        '
        Me.ElementHost1.Location = New System.Drawing.Point(0, 0)
        Me.ElementHost1.Name = "ElementHost1"
        Me.ElementHost1.Size = New System.Drawing.Size(549, 232)
        Me.ElementHost1.TabIndex = 9
        Me.ElementHost1.Text = "ElementHost1"
        Me.ElementHost1.Child = Me.DownPosted1
        '
        'DownloadPosted
        '
        Me.Location = New System.Drawing.Point(184, 250)
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(549, 232)
        Me.pnlContents.Controls.Add(Me.ElementHost1)
        Me.Name = "DownloadPosted"
        Me.lblTitle.Text = "Posted transactions"
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents ElementHost1 As System.Windows.Forms.Integration.ElementHost
    Friend DownPosted1 As DownloadPostedControl
End Class
