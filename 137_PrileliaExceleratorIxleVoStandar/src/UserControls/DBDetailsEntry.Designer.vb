Namespace UserControls
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class DBDetailsEntry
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
        Me.chkSavePassword = New System.Windows.Forms.CheckBox()
        Me.txtDatabase = New System.Windows.Forms.TextBox()
        Me.txtServer = New System.Windows.Forms.TextBox()
        Me.txtDBUserName = New System.Windows.Forms.TextBox()
        Me.txtPassword = New System.Windows.Forms.TextBox()
        Me.chkUseTrusted = New System.Windows.Forms.CheckBox()
        Me.lblDatabase = New System.Windows.Forms.Label()
        Me.lblServerName = New System.Windows.Forms.Label()
        Me.lblUserName = New System.Windows.Forms.Label()
        Me.lblPassword = New System.Windows.Forms.Label()
        Me.lblSys = New System.Windows.Forms.Label()
        Me.cmbsystem = New System.Windows.Forms.ComboBox()
        Me.SuspendLayout()
        '
        'chkSavePassword
        '
        Me.chkSavePassword.BackColor = System.Drawing.SystemColors.Control
        Me.chkSavePassword.Cursor = System.Windows.Forms.Cursors.Default
        Me.chkSavePassword.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkSavePassword.ForeColor = System.Drawing.SystemColors.ControlText
        Me.chkSavePassword.Location = New System.Drawing.Point(206, 110)
        Me.chkSavePassword.Name = "chkSavePassword"
        Me.chkSavePassword.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.chkSavePassword.Size = New System.Drawing.Size(101, 34)
        Me.chkSavePassword.TabIndex = 49
        Me.chkSavePassword.Text = "Save Password?"
        Me.chkSavePassword.UseVisualStyleBackColor = False
        '
        'txtDatabase
        '
        Me.txtDatabase.AcceptsReturn = True
        Me.txtDatabase.BackColor = System.Drawing.SystemColors.Window
        Me.txtDatabase.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtDatabase.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtDatabase.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtDatabase.Location = New System.Drawing.Point(74, 76)
        Me.txtDatabase.MaxLength = 0
        Me.txtDatabase.Name = "txtDatabase"
        Me.txtDatabase.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtDatabase.Size = New System.Drawing.Size(114, 21)
        Me.txtDatabase.TabIndex = 37
        Me.txtDatabase.Text = "cs3demo"
        '
        'txtServer
        '
        Me.txtServer.AcceptsReturn = True
        Me.txtServer.BackColor = System.Drawing.SystemColors.Window
        Me.txtServer.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtServer.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtServer.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtServer.Location = New System.Drawing.Point(74, 45)
        Me.txtServer.MaxLength = 0
        Me.txtServer.Name = "txtServer"
        Me.txtServer.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtServer.Size = New System.Drawing.Size(169, 22)
        Me.txtServer.TabIndex = 36
        '
        'txtDBUserName
        '
        Me.txtDBUserName.AcceptsReturn = True
        Me.txtDBUserName.BackColor = System.Drawing.SystemColors.Window
        Me.txtDBUserName.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtDBUserName.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtDBUserName.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtDBUserName.Location = New System.Drawing.Point(74, 106)
        Me.txtDBUserName.MaxLength = 0
        Me.txtDBUserName.Name = "txtDBUserName"
        Me.txtDBUserName.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtDBUserName.Size = New System.Drawing.Size(114, 22)
        Me.txtDBUserName.TabIndex = 38
        Me.txtDBUserName.Text = "scheme"
        '
        'txtPassword
        '
        Me.txtPassword.AcceptsReturn = True
        Me.txtPassword.BackColor = System.Drawing.SystemColors.Window
        Me.txtPassword.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtPassword.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtPassword.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtPassword.ImeMode = System.Windows.Forms.ImeMode.Disable
        Me.txtPassword.Location = New System.Drawing.Point(74, 137)
        Me.txtPassword.MaxLength = 0
        Me.txtPassword.Name = "txtPassword"
        Me.txtPassword.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.txtPassword.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtPassword.Size = New System.Drawing.Size(114, 22)
        Me.txtPassword.TabIndex = 39
        Me.txtPassword.Text = "password"
        '
        'chkUseTrusted
        '
        Me.chkUseTrusted.BackColor = System.Drawing.SystemColors.Control
        Me.chkUseTrusted.Cursor = System.Windows.Forms.Cursors.Default
        Me.chkUseTrusted.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkUseTrusted.ForeColor = System.Drawing.SystemColors.ControlText
        Me.chkUseTrusted.Location = New System.Drawing.Point(207, 81)
        Me.chkUseTrusted.Name = "chkUseTrusted"
        Me.chkUseTrusted.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.chkUseTrusted.Size = New System.Drawing.Size(101, 34)
        Me.chkUseTrusted.TabIndex = 40
        Me.chkUseTrusted.Text = "Use Trusted?"
        Me.chkUseTrusted.UseVisualStyleBackColor = False
        '
        'lblDatabase
        '
        Me.lblDatabase.AutoSize = True
        Me.lblDatabase.BackColor = System.Drawing.SystemColors.Control
        Me.lblDatabase.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblDatabase.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblDatabase.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblDatabase.Location = New System.Drawing.Point(3, 80)
        Me.lblDatabase.Name = "lblDatabase"
        Me.lblDatabase.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblDatabase.Size = New System.Drawing.Size(57, 14)
        Me.lblDatabase.TabIndex = 45
        Me.lblDatabase.Text = "Database"
        '
        'lblServerName
        '
        Me.lblServerName.AutoSize = True
        Me.lblServerName.BackColor = System.Drawing.SystemColors.Control
        Me.lblServerName.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblServerName.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblServerName.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblServerName.Location = New System.Drawing.Point(3, 49)
        Me.lblServerName.Name = "lblServerName"
        Me.lblServerName.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblServerName.Size = New System.Drawing.Size(42, 14)
        Me.lblServerName.TabIndex = 44
        Me.lblServerName.Text = "Server"
        '
        'lblUserName
        '
        Me.lblUserName.AutoSize = True
        Me.lblUserName.BackColor = System.Drawing.SystemColors.Control
        Me.lblUserName.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblUserName.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblUserName.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblUserName.Location = New System.Drawing.Point(3, 110)
        Me.lblUserName.Name = "lblUserName"
        Me.lblUserName.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblUserName.Size = New System.Drawing.Size(57, 14)
        Me.lblUserName.TabIndex = 43
        Me.lblUserName.Text = "SQL User"
        '
        'lblPassword
        '
        Me.lblPassword.AutoSize = True
        Me.lblPassword.BackColor = System.Drawing.SystemColors.Control
        Me.lblPassword.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblPassword.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblPassword.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblPassword.Location = New System.Drawing.Point(3, 141)
        Me.lblPassword.Name = "lblPassword"
        Me.lblPassword.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblPassword.Size = New System.Drawing.Size(58, 14)
        Me.lblPassword.TabIndex = 42
        Me.lblPassword.Text = "Password"
        '
        'lblSys
        '
        Me.lblSys.AutoSize = True
        Me.lblSys.BackColor = System.Drawing.SystemColors.Control
        Me.lblSys.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblSys.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblSys.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblSys.Location = New System.Drawing.Point(3, 17)
        Me.lblSys.Name = "lblSys"
        Me.lblSys.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblSys.Size = New System.Drawing.Size(47, 14)
        Me.lblSys.TabIndex = 41
        Me.lblSys.Text = "System"
        '
        'cmbsystem
        '
        Me.cmbsystem.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.Append
        Me.cmbsystem.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.ListItems
        Me.cmbsystem.BackColor = System.Drawing.SystemColors.Window
        Me.cmbsystem.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmbsystem.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmbsystem.ForeColor = System.Drawing.SystemColors.WindowText
        Me.cmbsystem.Location = New System.Drawing.Point(74, 14)
        Me.cmbsystem.Name = "cmbsystem"
        Me.cmbsystem.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmbsystem.Size = New System.Drawing.Size(105, 22)
        Me.cmbsystem.TabIndex = 35
        '
        'DBDetailsEntry
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.chkSavePassword)
        Me.Controls.Add(Me.txtDatabase)
        Me.Controls.Add(Me.txtServer)
        Me.Controls.Add(Me.txtDBUserName)
        Me.Controls.Add(Me.txtPassword)
        Me.Controls.Add(Me.chkUseTrusted)
        Me.Controls.Add(Me.cmbsystem)
        Me.Controls.Add(Me.lblDatabase)
        Me.Controls.Add(Me.lblServerName)
        Me.Controls.Add(Me.lblUserName)
        Me.Controls.Add(Me.lblPassword)
        Me.Controls.Add(Me.lblSys)
        Me.Name = "DBDetailsEntry"
        Me.Size = New System.Drawing.Size(318, 188)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents chkSavePassword As System.Windows.Forms.CheckBox
    Friend WithEvents txtDatabase As System.Windows.Forms.TextBox
    Friend WithEvents txtServer As System.Windows.Forms.TextBox
    Friend WithEvents txtDBUserName As System.Windows.Forms.TextBox
    Friend WithEvents txtPassword As System.Windows.Forms.TextBox
    Friend WithEvents chkUseTrusted As System.Windows.Forms.CheckBox
    Friend WithEvents lblDatabase As System.Windows.Forms.Label
    Friend WithEvents lblServerName As System.Windows.Forms.Label
    Friend WithEvents lblUserName As System.Windows.Forms.Label
    Friend WithEvents lblPassword As System.Windows.Forms.Label
    Friend WithEvents lblSys As System.Windows.Forms.Label
    Friend WithEvents cmbsystem As System.Windows.Forms.ComboBox

End Class
End Namespace
