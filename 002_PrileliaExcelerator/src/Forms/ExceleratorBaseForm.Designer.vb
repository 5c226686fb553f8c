Namespace Prilelia.Excelerator.Forms
    <Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
    Partial Class ExceleratorBaseForm
        Inherits Prilelia.Excelerator.Forms.ExceleratorBaseExHandlingForm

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
            Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ExceleratorBaseForm))
            Me.pnlHeading = New System.Windows.Forms.Panel()
            Me.Panel1 = New System.Windows.Forms.Panel()
            Me.pnlCloseSurround = New System.Windows.Forms.Panel()
            Me.picClose = New System.Windows.Forms.PictureBox()
            Me.picIcon = New System.Windows.Forms.PictureBox()
            Me.lblTitle = New System.Windows.Forms.Label()
            Me.pnlContents = New System.Windows.Forms.Panel()
            Me.pnlHeading.SuspendLayout()
            Me.Panel1.SuspendLayout()
            Me.pnlCloseSurround.SuspendLayout()
            CType(Me.picClose, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.picIcon, System.ComponentModel.ISupportInitialize).BeginInit()
            Me.SuspendLayout()
            '
            'pnlHeading
            '
            Me.pnlHeading.BackColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(173, Byte), Integer), CType(CType(238, Byte), Integer))
            Me.pnlHeading.Controls.Add(Me.Panel1)
            Me.pnlHeading.Controls.Add(Me.picIcon)
            Me.pnlHeading.Controls.Add(Me.lblTitle)
            Me.pnlHeading.Dock = System.Windows.Forms.DockStyle.Top
            Me.pnlHeading.Location = New System.Drawing.Point(0, 0)
            Me.pnlHeading.Margin = New System.Windows.Forms.Padding(0)
            Me.pnlHeading.Name = "pnlHeading"
            Me.pnlHeading.Size = New System.Drawing.Size(435, 30)
            Me.pnlHeading.TabIndex = 23
            '
            'Panel1
            '
            Me.Panel1.BackColor = System.Drawing.Color.Transparent
            Me.Panel1.Controls.Add(Me.pnlCloseSurround)
            Me.Panel1.Dock = System.Windows.Forms.DockStyle.Right
            Me.Panel1.Location = New System.Drawing.Point(392, 0)
            Me.Panel1.Name = "Panel1"
            Me.Panel1.Size = New System.Drawing.Size(43, 30)
            Me.Panel1.TabIndex = 14
            '
            'pnlCloseSurround
            '
            Me.pnlCloseSurround.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
            Me.pnlCloseSurround.BackColor = System.Drawing.Color.Transparent
            Me.pnlCloseSurround.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Center
            Me.pnlCloseSurround.Controls.Add(Me.picClose)
            Me.pnlCloseSurround.Location = New System.Drawing.Point(0, 4)
            Me.pnlCloseSurround.Margin = New System.Windows.Forms.Padding(3, 3, 20, 3)
            Me.pnlCloseSurround.Name = "pnlCloseSurround"
            Me.pnlCloseSurround.Size = New System.Drawing.Size(33, 23)
            Me.pnlCloseSurround.TabIndex = 13
            '
            'picClose
            '
            Me.picClose.BackColor = System.Drawing.Color.Transparent
            Me.picClose.Image = CType(resources.GetObject("picClose.Image"), System.Drawing.Image)
            Me.picClose.ImageLocation = ""
            Me.picClose.InitialImage = Global.My.Resources.Resources.action_delete
            Me.picClose.Location = New System.Drawing.Point(8, 3)
            Me.picClose.Name = "picClose"
            Me.picClose.Size = New System.Drawing.Size(20, 17)
            Me.picClose.TabIndex = 10
            Me.picClose.TabStop = False
            '
            'picIcon
            '
            Me.picIcon.BackColor = System.Drawing.Color.Transparent
            Me.picIcon.Image = CType(resources.GetObject("picIcon.Image"), System.Drawing.Image)
            Me.picIcon.Location = New System.Drawing.Point(10, 2)
            Me.picIcon.Name = "picIcon"
            Me.picIcon.Size = New System.Drawing.Size(20, 25)
            Me.picIcon.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
            Me.picIcon.TabIndex = 12
            Me.picIcon.TabStop = False
            '
            'lblTitle
            '
            Me.lblTitle.AutoSize = True
            Me.lblTitle.BackColor = System.Drawing.Color.Transparent
            Me.lblTitle.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
            Me.lblTitle.Location = New System.Drawing.Point(36, 7)
            Me.lblTitle.Name = "lblTitle"
            Me.lblTitle.Size = New System.Drawing.Size(33, 14)
            Me.lblTitle.TabIndex = 9
            Me.lblTitle.Text = "Title"
            '
            'pnlContents
            '
            Me.pnlContents.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                        Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
            Me.pnlContents.Location = New System.Drawing.Point(0, 29)
            Me.pnlContents.Name = "pnlContents"
            Me.pnlContents.Size = New System.Drawing.Size(433, 231)
            Me.pnlContents.TabIndex = 24
            '
            'ExceleratorBaseForm
            '
            Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
            Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
            Me.ClientSize = New System.Drawing.Size(435, 262)
            Me.ControlBox = False
            Me.Controls.Add(Me.pnlContents)
            Me.Controls.Add(Me.pnlHeading)
            Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
            Me.KeyPreview = True
            Me.Name = "ExceleratorBaseForm"
            Me.pnlHeading.ResumeLayout(False)
            Me.pnlHeading.PerformLayout()
            Me.Panel1.ResumeLayout(False)
            Me.pnlCloseSurround.ResumeLayout(False)
            CType(Me.picClose, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.picIcon, System.ComponentModel.ISupportInitialize).EndInit()
            Me.ResumeLayout(False)

        End Sub

        Friend WithEvents pnlCloseSurround As System.Windows.Forms.Panel
        Friend WithEvents picClose As System.Windows.Forms.PictureBox
        Friend WithEvents picIcon As System.Windows.Forms.PictureBox
        Protected WithEvents lblTitle As System.Windows.Forms.Label
        Protected WithEvents pnlContents As System.Windows.Forms.Panel
        Protected Friend WithEvents pnlHeading As System.Windows.Forms.Panel
        Friend WithEvents Panel1 As System.Windows.Forms.Panel

    End Class
End Namespace
