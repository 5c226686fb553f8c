Namespace Forms
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class PORExOptions
    Inherits Prilelia.Excelerator.Forms.ExceleratorBaseForm

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal Disposing As Boolean)
        If Disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(Disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer
    Public ToolTipMain As System.Windows.Forms.ToolTip
    Public WithEvents chkBrowseOnlySupplier As System.Windows.Forms.CheckBox
    Public WithEvents chkShowCommentsOnBrowse As System.Windows.Forms.CheckBox
    Public WithEvents cmdOK As System.Windows.Forms.Button
    Public WithEvents cmdCancel As System.Windows.Forms.Button
    Public WithEvents chkLoadOrderOnChange As System.Windows.Forms.CheckBox
    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(PORExOptions))
        Me.ToolTipMain = New System.Windows.Forms.ToolTip(Me.components)
        Me.cmdOK = New System.Windows.Forms.Button
        Me.cmdCancel = New System.Windows.Forms.Button
        Me.chkBrowseOnlySupplier = New System.Windows.Forms.CheckBox
        Me.chkShowCommentsOnBrowse = New System.Windows.Forms.CheckBox
        Me.chkLoadOrderOnChange = New System.Windows.Forms.CheckBox
        Me.chkBlankCarriesForward = New System.Windows.Forms.CheckBox
        Me.pnlHeading.SuspendLayout()
        Me.SuspendLayout()
        '
        'pnlHeading
        '
        '
        'lblTitle
        '
        Me.lblTitle.Size = New System.Drawing.Size(105, 14)
        Me.lblTitle.Text = "Receipt Options"
        Me.pnlHeading.BackgroundImage = CType(resources.GetObject("pnlHeading.BackgroundImage"), System.Drawing.Image)
        Me.pnlHeading.Size = New System.Drawing.Size(399, 30)
        '
        'cmdOK
        '
        Me.cmdOK.BackColor = System.Drawing.SystemColors.Control
        Me.cmdOK.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdOK.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdOK.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdOK.Image = CType(resources.GetObject("cmdOK.Image"), System.Drawing.Image)
        Me.cmdOK.Location = New System.Drawing.Point(308, 42)
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdOK.Size = New System.Drawing.Size(73, 53)
        Me.cmdOK.TabIndex = 2
        Me.cmdOK.Text = "Save"
        Me.cmdOK.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.cmdOK.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        Me.ToolTipMain.SetToolTip(Me.cmdOK, "Close")
        Me.cmdOK.UseVisualStyleBackColor = False
        '
        'cmdCancel
        '
        Me.cmdCancel.BackColor = System.Drawing.SystemColors.Control
        Me.cmdCancel.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdCancel.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdCancel.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdCancel.Image = My.Resources.Resources.close_24
        Me.cmdCancel.Location = New System.Drawing.Point(308, 101)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdCancel.Size = New System.Drawing.Size(73, 53)
        Me.cmdCancel.TabIndex = 1
        Me.cmdCancel.Text = "Close"
        Me.cmdCancel.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.cmdCancel.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        Me.ToolTipMain.SetToolTip(Me.cmdCancel, "Cancel Changes")
        Me.cmdCancel.UseVisualStyleBackColor = False
        '
        'chkBrowseOnlySupplier
        '
        Me.chkBrowseOnlySupplier.BackColor = System.Drawing.SystemColors.Control
        Me.chkBrowseOnlySupplier.Cursor = System.Windows.Forms.Cursors.Default
        Me.chkBrowseOnlySupplier.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkBrowseOnlySupplier.ForeColor = System.Drawing.SystemColors.ControlText
        Me.chkBrowseOnlySupplier.Location = New System.Drawing.Point(12, 91)
        Me.chkBrowseOnlySupplier.Name = "chkBrowseOnlySupplier"
        Me.chkBrowseOnlySupplier.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.chkBrowseOnlySupplier.Size = New System.Drawing.Size(277, 27)
        Me.chkBrowseOnlySupplier.TabIndex = 4
        Me.chkBrowseOnlySupplier.Text = "Display only for entered supplier in browse"
        Me.chkBrowseOnlySupplier.UseVisualStyleBackColor = False
        '
        'chkShowCommentsOnBrowse
        '
        Me.chkShowCommentsOnBrowse.BackColor = System.Drawing.SystemColors.Control
        Me.chkShowCommentsOnBrowse.Cursor = System.Windows.Forms.Cursors.Default
        Me.chkShowCommentsOnBrowse.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkShowCommentsOnBrowse.ForeColor = System.Drawing.SystemColors.ControlText
        Me.chkShowCommentsOnBrowse.Location = New System.Drawing.Point(12, 68)
        Me.chkShowCommentsOnBrowse.Name = "chkShowCommentsOnBrowse"
        Me.chkShowCommentsOnBrowse.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.chkShowCommentsOnBrowse.Size = New System.Drawing.Size(233, 25)
        Me.chkShowCommentsOnBrowse.TabIndex = 3
        Me.chkShowCommentsOnBrowse.Text = "Show Comments on Browse"
        Me.chkShowCommentsOnBrowse.UseVisualStyleBackColor = False
        '
        'chkLoadOrderOnChange
        '
        Me.chkLoadOrderOnChange.BackColor = System.Drawing.SystemColors.Control
        Me.chkLoadOrderOnChange.Cursor = System.Windows.Forms.Cursors.Default
        Me.chkLoadOrderOnChange.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkLoadOrderOnChange.ForeColor = System.Drawing.SystemColors.ControlText
        Me.chkLoadOrderOnChange.Location = New System.Drawing.Point(12, 41)
        Me.chkLoadOrderOnChange.Name = "chkLoadOrderOnChange"
        Me.chkLoadOrderOnChange.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.chkLoadOrderOnChange.Size = New System.Drawing.Size(277, 33)
        Me.chkLoadOrderOnChange.TabIndex = 0
        Me.chkLoadOrderOnChange.Text = "Load Order on Entry of Order Number"
        Me.chkLoadOrderOnChange.UseVisualStyleBackColor = False
        '
        'chkBlankCarriesForward
        '
        Me.chkBlankCarriesForward.BackColor = System.Drawing.SystemColors.Control
        Me.chkBlankCarriesForward.Cursor = System.Windows.Forms.Cursors.Default
        Me.chkBlankCarriesForward.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkBlankCarriesForward.ForeColor = System.Drawing.SystemColors.ControlText
        Me.chkBlankCarriesForward.Location = New System.Drawing.Point(12, 119)
        Me.chkBlankCarriesForward.Name = "chkBlankCarriesForward"
        Me.chkBlankCarriesForward.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.chkBlankCarriesForward.Size = New System.Drawing.Size(277, 24)
        Me.chkBlankCarriesForward.TabIndex = 5
        Me.chkBlankCarriesForward.Text = "Carries forward blank data"
        Me.chkBlankCarriesForward.UseVisualStyleBackColor = False
        '
        'PORExOptions
        '
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.BackgroundImage = CType(resources.GetObject("$this.BackgroundImage"), System.Drawing.Image)
        Me.CancelButton = Me.cmdCancel
        Me.ClientSize = New System.Drawing.Size(399, 187)
        Me.Controls.Add(Me.chkBlankCarriesForward)
        Me.Controls.Add(Me.chkBrowseOnlySupplier)
        Me.Controls.Add(Me.chkShowCommentsOnBrowse)
        Me.Controls.Add(Me.cmdOK)
        Me.Controls.Add(Me.cmdCancel)
        Me.Controls.Add(Me.chkLoadOrderOnChange)
        Me.Cursor = System.Windows.Forms.Cursors.Default
        Me.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Location = New System.Drawing.Point(4, 30)
        Me.Name = "PORExOptions"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Controls.SetChildIndex(Me.pnlHeading, 0)
        Me.Controls.SetChildIndex(Me.pnlContents, 0)
        Me.Controls.SetChildIndex(Me.chkLoadOrderOnChange, 0)
        Me.Controls.SetChildIndex(Me.cmdCancel, 0)
        Me.Controls.SetChildIndex(Me.cmdOK, 0)
        Me.Controls.SetChildIndex(Me.chkShowCommentsOnBrowse, 0)
        Me.Controls.SetChildIndex(Me.chkBrowseOnlySupplier, 0)
        Me.Controls.SetChildIndex(Me.chkBlankCarriesForward, 0)
        Me.pnlHeading.ResumeLayout(False)
        Me.pnlHeading.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Public WithEvents chkBlankCarriesForward As System.Windows.Forms.CheckBox
End Class
End Namespace
