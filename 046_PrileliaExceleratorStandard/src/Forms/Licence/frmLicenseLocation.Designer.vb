Namespace Forms.Licence
    <Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> Partial Class frmLicenseLocation
#Region "Windows Form Designer generated code "
        <System.Diagnostics.DebuggerNonUserCode()> Public Sub New()
            MyBase.New()
            'This call is required by the Windows Form Designer.
            InitializeComponent()
        End Sub
        'Form overrides dispose to clean up the component list.
        <System.Diagnostics.DebuggerNonUserCode()> Protected Overloads Overrides Sub Dispose(ByVal Disposing As Boolean)
            If Disposing Then
                If Not components Is Nothing Then
                    components.Dispose()
                End If
            End If
            MyBase.Dispose(Disposing)
        End Sub
        'Required by the Windows Form Designer
        Private components As System.ComponentModel.IContainer
        Public ToolTip1 As System.Windows.Forms.ToolTip
        Public WithEvents chkUseRegistry As System.Windows.Forms.CheckBox
        Public WithEvents OKButton As System.Windows.Forms.Button
        Public WithEvents CancelButton_Renamed As System.Windows.Forms.Button
        Public WithEvents txtAlternateLocation As System.Windows.Forms.TextBox
        Public WithEvents chkUseAlternateFileLocation As System.Windows.Forms.CheckBox
        Public WithEvents lblAlternateLocation As System.Windows.Forms.Label
        Public WithEvents lblInfo As System.Windows.Forms.Label
        'NOTE: The following procedure is required by the Windows Form Designer
        'It can be modified using the Windows Form Designer.  
        'Do not modify it using the code editor.
        <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
            Me.components = New System.ComponentModel.Container()
            Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmLicenseLocation))
            Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
            Me.chkUseRegistry = New System.Windows.Forms.CheckBox()
            Me.OKButton = New System.Windows.Forms.Button()
            Me.CancelButton_Renamed = New System.Windows.Forms.Button()
            Me.txtAlternateLocation = New System.Windows.Forms.TextBox()
            Me.chkUseAlternateFileLocation = New System.Windows.Forms.CheckBox()
            Me.lblAlternateLocation = New System.Windows.Forms.Label()
            Me.lblInfo = New System.Windows.Forms.Label()
            Me.Panel1 = New System.Windows.Forms.Panel()
            Me.Panel3 = New System.Windows.Forms.Panel()
            Me.picClose = New System.Windows.Forms.PictureBox()
            Me.lblTitle = New System.Windows.Forms.Label()
            Me.Panel2 = New System.Windows.Forms.Panel()
            Me.picIcon = New System.Windows.Forms.PictureBox()
            Me.Panel1.SuspendLayout()
            Me.Panel3.SuspendLayout()
            CType(Me.picClose, System.ComponentModel.ISupportInitialize).BeginInit()
            Me.Panel2.SuspendLayout()
            CType(Me.picIcon, System.ComponentModel.ISupportInitialize).BeginInit()
            Me.SuspendLayout()
            '
            'chkUseRegistry
            '
            Me.chkUseRegistry.BackColor = System.Drawing.Color.Transparent
            Me.chkUseRegistry.Cursor = System.Windows.Forms.Cursors.Default
            resources.ApplyResources(Me.chkUseRegistry, "chkUseRegistry")
            Me.chkUseRegistry.ForeColor = System.Drawing.SystemColors.ControlText
            Me.chkUseRegistry.Name = "chkUseRegistry"
            Me.chkUseRegistry.UseVisualStyleBackColor = False
            '
            'OKButton
            '
            Me.OKButton.BackColor = System.Drawing.SystemColors.Control
            Me.OKButton.Cursor = System.Windows.Forms.Cursors.Default
            resources.ApplyResources(Me.OKButton, "OKButton")
            Me.OKButton.ForeColor = System.Drawing.SystemColors.ControlText
            Me.OKButton.Name = "OKButton"
            Me.OKButton.UseVisualStyleBackColor = False
            '
            'CancelButton_Renamed
            '
            Me.CancelButton_Renamed.BackColor = System.Drawing.SystemColors.Control
            Me.CancelButton_Renamed.Cursor = System.Windows.Forms.Cursors.Default
            resources.ApplyResources(Me.CancelButton_Renamed, "CancelButton_Renamed")
            Me.CancelButton_Renamed.ForeColor = System.Drawing.SystemColors.ControlText
            Me.CancelButton_Renamed.Name = "CancelButton_Renamed"
            Me.CancelButton_Renamed.UseVisualStyleBackColor = False
            '
            'txtAlternateLocation
            '
            Me.txtAlternateLocation.AcceptsReturn = True
            Me.txtAlternateLocation.BackColor = System.Drawing.SystemColors.Window
            Me.txtAlternateLocation.Cursor = System.Windows.Forms.Cursors.IBeam
            resources.ApplyResources(Me.txtAlternateLocation, "txtAlternateLocation")
            Me.txtAlternateLocation.ForeColor = System.Drawing.SystemColors.WindowText
            Me.txtAlternateLocation.Name = "txtAlternateLocation"
            '
            'chkUseAlternateFileLocation
            '
            Me.chkUseAlternateFileLocation.BackColor = System.Drawing.Color.Transparent
            Me.chkUseAlternateFileLocation.Cursor = System.Windows.Forms.Cursors.Default
            resources.ApplyResources(Me.chkUseAlternateFileLocation, "chkUseAlternateFileLocation")
            Me.chkUseAlternateFileLocation.ForeColor = System.Drawing.SystemColors.ControlText
            Me.chkUseAlternateFileLocation.Name = "chkUseAlternateFileLocation"
            Me.chkUseAlternateFileLocation.UseVisualStyleBackColor = False
            '
            'lblAlternateLocation
            '
            Me.lblAlternateLocation.BackColor = System.Drawing.Color.Transparent
            Me.lblAlternateLocation.Cursor = System.Windows.Forms.Cursors.Default
            resources.ApplyResources(Me.lblAlternateLocation, "lblAlternateLocation")
            Me.lblAlternateLocation.ForeColor = System.Drawing.SystemColors.ControlText
            Me.lblAlternateLocation.Name = "lblAlternateLocation"
            '
            'lblInfo
            '
            Me.lblInfo.BackColor = System.Drawing.Color.Transparent
            Me.lblInfo.Cursor = System.Windows.Forms.Cursors.Default
            resources.ApplyResources(Me.lblInfo, "lblInfo")
            Me.lblInfo.ForeColor = System.Drawing.SystemColors.ControlText
            Me.lblInfo.Name = "lblInfo"
            '
            'Panel1
            '
            Me.Panel1.Controls.Add(Me.picIcon)
            Me.Panel1.Controls.Add(Me.Panel3)
            Me.Panel1.Controls.Add(Me.lblTitle)
            resources.ApplyResources(Me.Panel1, "Panel1")
            Me.Panel1.Name = "Panel1"
            '
            'Panel3
            '
            resources.ApplyResources(Me.Panel3, "Panel3")
            Me.Panel3.BackColor = System.Drawing.Color.Transparent
            Me.Panel3.Controls.Add(Me.picClose)
            Me.Panel3.Name = "Panel3"
            '
            'picClose
            '
            Me.picClose.BackColor = System.Drawing.Color.Transparent
            Me.picClose.Image = My.Resources.Resources.action_delete
            resources.ApplyResources(Me.picClose, "picClose")
            Me.picClose.Name = "picClose"
            Me.picClose.TabStop = False
            '
            'lblTitle
            '
            resources.ApplyResources(Me.lblTitle, "lblTitle")
            Me.lblTitle.BackColor = System.Drawing.Color.Transparent
            Me.lblTitle.Name = "lblTitle"
            '
            'Panel2
            '
            Me.Panel2.BackColor = System.Drawing.Color.White
            Me.Panel2.Controls.Add(Me.OKButton)
            Me.Panel2.Controls.Add(Me.CancelButton_Renamed)
            resources.ApplyResources(Me.Panel2, "Panel2")
            Me.Panel2.Name = "Panel2"
            '
            'picIcon
            '
            Me.picIcon.BackColor = System.Drawing.Color.Transparent
            resources.ApplyResources(Me.picIcon, "picIcon")
            Me.picIcon.Name = "picIcon"
            Me.picIcon.TabStop = False
            '
            'frmLicenseLocation
            '
            resources.ApplyResources(Me, "$this")
            Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
            Me.BackColor = System.Drawing.Color.White
            Me.ControlBox = False
            Me.Controls.Add(Me.Panel2)
            Me.Controls.Add(Me.Panel1)
            Me.Controls.Add(Me.chkUseRegistry)
            Me.Controls.Add(Me.txtAlternateLocation)
            Me.Controls.Add(Me.chkUseAlternateFileLocation)
            Me.Controls.Add(Me.lblAlternateLocation)
            Me.Controls.Add(Me.lblInfo)
            Me.Cursor = System.Windows.Forms.Cursors.Default
            Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
            Me.MaximizeBox = False
            Me.MinimizeBox = False
            Me.Name = "frmLicenseLocation"
            Me.TopMost = True
            Me.Panel1.ResumeLayout(False)
            Me.Panel1.PerformLayout()
            Me.Panel3.ResumeLayout(False)
            CType(Me.picClose, System.ComponentModel.ISupportInitialize).EndInit()
            Me.Panel2.ResumeLayout(False)
            CType(Me.picIcon, System.ComponentModel.ISupportInitialize).EndInit()
            Me.ResumeLayout(False)
            Me.PerformLayout()

        End Sub
        Friend WithEvents Panel1 As System.Windows.Forms.Panel
        Friend WithEvents Panel3 As System.Windows.Forms.Panel
        Friend WithEvents picClose As PictureBox
        Friend WithEvents lblTitle As Label
        Friend WithEvents Panel2 As Panel
        Friend WithEvents picIcon As PictureBox
#End Region
    End Class
End Namespace
