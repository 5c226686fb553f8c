Namespace UserControls
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class CompanySelection
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal Disposing As Boolean)
        If Disposing Then
            Me.UserControl_Terminate()
            If (Not (Me.components) Is Nothing) Then
                Me.components.Dispose()
            End If
        End If
        MyBase.Dispose(Disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer
    Public ToolTipMain As System.Windows.Forms.ToolTip

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.ToolTipMain = New System.Windows.Forms.ToolTip(Me.components)
        Me.lblCompanyMessage = New System.Windows.Forms.Label()
        Me.btnMasterTest = New System.Windows.Forms.Button()
        Me.btnMasterExit = New System.Windows.Forms.Button()
        Me.btnMasterOK = New System.Windows.Forms.Button()
        Me.cmbCompany = New System.Windows.Forms.ComboBox()
        Me.SuspendLayout()
        '
        'lblCompanyMessage
        '
        Me.lblCompanyMessage.AutoSize = True
        Me.lblCompanyMessage.Location = New System.Drawing.Point(140, 23)
        Me.lblCompanyMessage.Name = "lblCompanyMessage"
        Me.lblCompanyMessage.Size = New System.Drawing.Size(128, 16)
        Me.lblCompanyMessage.TabIndex = 65
        Me.lblCompanyMessage.Text = "Company Description"
        '
        'btnMasterTest
        '
        Me.btnMasterTest.BackColor = System.Drawing.SystemColors.Control
        Me.btnMasterTest.Cursor = System.Windows.Forms.Cursors.Default
        Me.btnMasterTest.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnMasterTest.ForeColor = System.Drawing.SystemColors.ControlText
        Me.btnMasterTest.Image = Global.Prilelia.Excelerator.IxleVo.Standard.My.Resources.Resources.answer_good16
        Me.btnMasterTest.Location = New System.Drawing.Point(428, 11)
        Me.btnMasterTest.Name = "btnMasterTest"
        Me.btnMasterTest.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.btnMasterTest.Size = New System.Drawing.Size(60, 40)
        Me.btnMasterTest.TabIndex = 64
        Me.btnMasterTest.Text = "Test"
        Me.btnMasterTest.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        Me.btnMasterTest.UseVisualStyleBackColor = False
        '
        'btnMasterExit
        '
        Me.btnMasterExit.BackColor = System.Drawing.SystemColors.Control
        Me.btnMasterExit.Cursor = System.Windows.Forms.Cursors.Default
        Me.btnMasterExit.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnMasterExit.ForeColor = System.Drawing.SystemColors.ControlText
        Me.btnMasterExit.Image = Global.Prilelia.Excelerator.IxleVo.Standard.My.Resources.Resources.close
        Me.btnMasterExit.Location = New System.Drawing.Point(357, 11)
        Me.btnMasterExit.Name = "btnMasterExit"
        Me.btnMasterExit.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.btnMasterExit.Size = New System.Drawing.Size(60, 40)
        Me.btnMasterExit.TabIndex = 63
        Me.btnMasterExit.Text = "Close"
        Me.btnMasterExit.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        Me.btnMasterExit.UseVisualStyleBackColor = False
        '
        'btnMasterOK
        '
        Me.btnMasterOK.BackColor = System.Drawing.SystemColors.Control
        Me.btnMasterOK.Cursor = System.Windows.Forms.Cursors.Default
        Me.btnMasterOK.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnMasterOK.ForeColor = System.Drawing.SystemColors.ControlText
        Me.btnMasterOK.Image = Global.Prilelia.Excelerator.IxleVo.Standard.My.Resources.Resources.update
        Me.btnMasterOK.Location = New System.Drawing.Point(286, 11)
        Me.btnMasterOK.Name = "btnMasterOK"
        Me.btnMasterOK.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.btnMasterOK.Size = New System.Drawing.Size(60, 40)
        Me.btnMasterOK.TabIndex = 62
        Me.btnMasterOK.Text = "Save"
        Me.btnMasterOK.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        Me.btnMasterOK.UseVisualStyleBackColor = False
        '
        'cmbCompany
        '
        Me.cmbCompany.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbCompany.FormattingEnabled = True
        Me.cmbCompany.Location = New System.Drawing.Point(16, 17)
        Me.cmbCompany.Name = "cmbCompany"
        Me.cmbCompany.Size = New System.Drawing.Size(121, 24)
        Me.cmbCompany.TabIndex = 66
        '
        'CompanySelection
        '
        Me.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.Controls.Add(Me.cmbCompany)
        Me.Controls.Add(Me.lblCompanyMessage)
        Me.Controls.Add(Me.btnMasterTest)
        Me.Controls.Add(Me.btnMasterExit)
        Me.Controls.Add(Me.btnMasterOK)
        Me.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Name = "CompanySelection"
        Me.Size = New System.Drawing.Size(502, 68)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents btnMasterTest As System.Windows.Forms.Button
    Friend WithEvents btnMasterExit As System.Windows.Forms.Button
    Friend WithEvents btnMasterOK As System.Windows.Forms.Button
    Friend WithEvents lblCompanyMessage As System.Windows.Forms.Label
    Friend WithEvents cmbCompany As System.Windows.Forms.ComboBox

End Class
End Namespace
