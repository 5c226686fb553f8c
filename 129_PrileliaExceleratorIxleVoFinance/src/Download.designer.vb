<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Download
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
        Me.lblBatchNumPrompt = New System.Windows.Forms.Label()
        Me.cmbBatchList = New System.Windows.Forms.ComboBox()
        Me.CancelButton1 = New Prilelia.Excelerator.Shared.CancelButton()
        Me.OkButton1 = New Prilelia.Excelerator.Shared.UserControls.OKButton()
        Me.pnlContents.SuspendLayout()
        Me.pnlHeading.SuspendLayout()
        Me.SuspendLayout()
        '
        'lblTitle
        '
        Me.lblTitle.Size = New System.Drawing.Size(119, 14)
        Me.lblTitle.Text = "Download a batch"
        '
        'pnlContents
        '
        Me.pnlContents.Controls.Add(Me.OkButton1)
        Me.pnlContents.Controls.Add(Me.CancelButton1)
        Me.pnlContents.Controls.Add(Me.cmbBatchList)
        Me.pnlContents.Controls.Add(Me.lblBatchNumPrompt)
        Me.pnlContents.Location = New System.Drawing.Point(0, 33)
        Me.pnlContents.Size = New System.Drawing.Size(496, 117)
        '
        'pnlHeading
        '
        Me.pnlHeading.Size = New System.Drawing.Size(506, 30)
        '
        'lblBatchNumPrompt
        '
        Me.lblBatchNumPrompt.AutoSize = True
        Me.lblBatchNumPrompt.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblBatchNumPrompt.Location = New System.Drawing.Point(40, 32)
        Me.lblBatchNumPrompt.Name = "lblBatchNumPrompt"
        Me.lblBatchNumPrompt.Size = New System.Drawing.Size(97, 16)
        Me.lblBatchNumPrompt.TabIndex = 64
        Me.lblBatchNumPrompt.Text = "Batch Number :"
        '
        'cmbBatchList
        '
        Me.cmbBatchList.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmbBatchList.FormattingEnabled = True
        Me.cmbBatchList.Location = New System.Drawing.Point(153, 29)
        Me.cmbBatchList.Name = "cmbBatchList"
        Me.cmbBatchList.Size = New System.Drawing.Size(160, 24)
        Me.cmbBatchList.TabIndex = 65
        '
        'CancelButton1
        '
        Me.CancelButton1.Location = New System.Drawing.Point(360, 59)
        Me.CancelButton1.Name = "CancelButton1"
        Me.CancelButton1.Size = New System.Drawing.Size(60, 40)
        Me.CancelButton1.TabIndex = 66
        '
        'OkButton1
        '
        Me.OkButton1.Location = New System.Drawing.Point(360, 13)
        Me.OkButton1.Name = "OkButton1"
        Me.OkButton1.Size = New System.Drawing.Size(60, 40)
        Me.OkButton1.TabIndex = 67
        '
        'Download
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.Window
        Me.ClientSize = New System.Drawing.Size(506, 154)
        Me.Name = "Download"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.pnlContents.ResumeLayout(False)
        Me.pnlContents.PerformLayout()
        Me.pnlHeading.ResumeLayout(False)
        Me.pnlHeading.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents picClose As System.Windows.Forms.PictureBox
    Friend WithEvents picIcon As System.Windows.Forms.PictureBox
    Friend WithEvents lblBatchNumPrompt As System.Windows.Forms.Label
    Friend WithEvents cmbBatchList As System.Windows.Forms.ComboBox
    Friend WithEvents OkButton1 As Prilelia.Excelerator.Shared.UserControls.OKButton
    Friend WithEvents CancelButton1 As Prilelia.Excelerator.Shared.CancelButton

End Class
