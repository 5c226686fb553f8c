' Lets the user enter database connection details: system type, server, database, user name,
' password and the trusted and save-password options. BindToSageConnection ties these controls to
' a DBConnectionDetails object, and a Parse handler turns the combo text back into a
' DatabaseTypeEnum. The combo is filled on Load. When the user commits a system choice,
' EnableControl relabels and enables the fields for that system and then passes the mapped enum to
' the DatabaseTypeChangedHandler delegate.
Imports Prilelia.IxleVo.Common.Types.Interfaces
Imports Prilelia.IxleVo.Common.SageConfiguration
Imports System.ComponentModel

Namespace UserControls
Public Class DBDetailsEntry
    ''' <summary>
    ''' Signature of the callback that receives the system the user committed in the combo.
    ''' </summary>
    Public Delegate Sub DatabaseTypeChangedDelegate(ByVal NewSystem As DatabaseTypeEnum)
    Public Property DatabaseTypeChangedHandler As DatabaseTypeChangedDelegate
    ''' <summary>
    ''' Compares the text against the name properties; any other text, such as the Tecc name, falls
    ''' through to SQLServer. For example, "Informix" returns Informix and "Tecc" returns SQLServer.
    ''' </summary>
    Private Function MapSystemText(ByVal Text As String) As DatabaseTypeEnum

        Select Case Text

            Case SQLServerDBName
                Return DatabaseTypeEnum.SQLServer
            Case OracleDBName
                Return DatabaseTypeEnum.Oracle
            Case InformixDBName
                Return DatabaseTypeEnum.Informix

            Case Else
                Return DatabaseTypeEnum.SQLServer
        End Select


    End Function
    ''' <summary>
    ''' Hidden from the designer's property grid; these fixed names serve as both the combo items
    ''' and the Select Case keys.
    ''' </summary>
    <Browsable(False)>
    Public ReadOnly Property SQLServerDBName() As String
        Get
            Return "SQLServer"
        End Get
    End Property
    <Browsable(False)>
    Public ReadOnly Property OracleDBName() As String
        Get
            Return "Oracle"
        End Get
    End Property
    <Browsable(False)>
    Public ReadOnly Property TECCDBName() As String
        Get
            Return "Tecc"
        End Get
    End Property
    <Browsable(False)>
    Public ReadOnly Property InformixDBName() As String
        Get
            Return "Informix"
        End Get
    End Property
    ''' <summary>
    ''' Stores the background as an OLE colour, which is in BGR order, so 255 means red. Setting it
    ''' repaints the control, its labels and the trusted checkbox so they all match.
    ''' </summary>
    <Browsable(True)>
    Public Property CtlBackColor() As Integer
        Get
            Return ColorTranslator.ToOle(Me.BackColor)
        End Get
        Set(ByVal value As Integer)
            Me.BackColor = ColorTranslator.FromOle(value)
            Me.lblDatabase.BackColor = ColorTranslator.FromOle(value)
            Me.lblPassword.BackColor = ColorTranslator.FromOle(value)
            Me.lblSys.BackColor = ColorTranslator.FromOle(value)
            Me.lblServerName.BackColor = ColorTranslator.FromOle(value)
            Me.lblUserName.BackColor = ColorTranslator.FromOle(value)
            Me.chkUseTrusted.BackColor = ColorTranslator.FromOle(value)
        End Set
    End Property
    Private Sub chkUseTrusted_CheckStateChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs)

    End Sub
    ''' <summary>
    ''' Clears the list first so that a repeated call does not duplicate items; the order of the Add
    ''' calls is the dropdown order.
    ''' </summary>
    Private Sub PopulateCombo()
        cmbsystem.Items.Clear()
        cmbsystem.Items.Add(OracleDBName)
        cmbsystem.Items.Add(InformixDBName)
        cmbsystem.Items.Add(SQLServerDBName)
    End Sub
    Private Sub lblSys_Click(sender As Object, e As EventArgs) Handles lblSys.Click

    End Sub

    ''' <summary>
    ''' SelectionChangeCommitted fires only for user choices, so changes from binding or from code
    ''' do not relabel the fields or notify the delegate.
    ''' </summary>
    Private Sub EnableControl(ByVal sender As System.Object, ByVal e As System.EventArgs) _
    Handles cmbsystem.SelectionChangeCommitted
        Select Case cmbsystem.Text
            Case InformixDBName
                ' Informix connects through a system DSN, so the database box is disabled and
                ' trusted authentication is switched off.
                Me.lblServerName.Text = "SystemDSN"
                Me.lblUserName.Text = "User"
                Me.txtDatabase.Enabled = False
                Me.txtDBUserName.Enabled = True
                Me.txtPassword.Enabled = True
                ' Unchecking raises CheckedChanged, which re-enables the user name and password
                ' boxes before the checkbox itself is disabled.
                chkUseTrusted.CheckState = CheckState.Unchecked
                chkUseTrusted.Enabled = False
            Case SQLServerDBName
                Me.lblUserName.Text = "SQL-User"
                Me.lblServerName.Text = "Server"
                Me.txtDatabase.Enabled = True
                ' For SQL Server the credential boxes follow the trusted checkbox, matching the
                ' rule in chkUseTrusted_CheckedChanged.
                Me.txtDBUserName.Enabled = Not chkUseTrusted.Checked
                Me.txtPassword.Enabled = Not chkUseTrusted.Checked
                chkUseTrusted.Enabled = True

            Case OracleDBName
                Me.lblUserName.Text = "User"
                Me.lblServerName.Text = "Service Name"
                Me.txtDatabase.Enabled = True
                Me.txtDBUserName.Enabled = True
                Me.txtPassword.Enabled = True
                chkUseTrusted.CheckState = CheckState.Unchecked
                chkUseTrusted.Enabled = False

        End Select
        ' Notifies the listener only after the field states are updated, so it sees the form
        ' already set up for the new system.
        DatabaseTypeChangedHandler.Invoke(MapSystemText(cmbsystem.Text))
    End Sub

    Private Sub ConnectionDetailsEntry_Load(ByVal sender As Object, ByVal e As EventArgs) _
     Handles MyBase.Load
        PopulateCombo()

    End Sub

    ''' <summary>
    ''' Trusted authentication needs no user name or password, so both boxes are disabled while it
    ''' is checked. This handler runs for clicks, for code changes and for changes pushed from the
    ''' binding.
    ''' </summary>
    Private Sub chkUseTrusted_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) _
        Handles chkUseTrusted.CheckedChanged
        If chkUseTrusted.Checked Then
            Me.txtDBUserName.Enabled = False
            Me.txtPassword.Enabled = False
        Else
            Me.txtDBUserName.Enabled = True
            Me.txtPassword.Enabled = True
        End If
    End Sub
    ''' <summary>
    ''' Clearing each control's bindings first lets the control be rebound to another details
    ''' object; adding a second binding on the same property would throw.
    ''' </summary>
    Public Sub BindToSageConnection(ByVal connDetails As DBConnectionDetails)
        txtDatabase.DataBindings.Clear()
        txtDBUserName.DataBindings.Clear()
        txtPassword.DataBindings.Clear()
        txtServer.DataBindings.Clear()
        txtServer.DataBindings.Add("Text", connDetails, "Server")
        txtDatabase.DataBindings.Add("Text", connDetails, "DatabaseName")
        txtDBUserName.DataBindings.Add("Text", connDetails, "UserName")
        txtPassword.DataBindings.Add("Text", connDetails, "Password")

        chkSavePassword.DataBindings.Clear()
        chkUseTrusted.DataBindings.Clear()
        chkSavePassword.DataBindings.Add("Checked", connDetails, "SavePassword")
        chkUseTrusted.DataBindings.Add("Checked", connDetails, "UseTrusted")

        'Needs a custom binding as there is a data type mismatch
        Dim binding As New Binding("Text", connDetails, "DatabaseType")
        ' Parse converts the combo text to the enum when the value is written to connDetails. In
        ' the other direction the enum's default string form is shown, and it matches the name
        ' properties.
        AddHandler binding.Parse, AddressOf StringToDatabaseType
        cmbsystem.DataBindings.Clear()
        cmbsystem.DataBindings.Add(binding)

        If txtServer.DataBindings.Count = 0 Then
            AddHandler connDetails.PropertyChanged, AddressOf PropertyChanged
        End If
    End Sub
    ''' <summary>
    ''' Acts only when the target type is DatabaseTypeEnum. For example, "Oracle" becomes
    ''' DatabaseTypeEnum.Oracle, while text matching none of the three names stays a string.
    ''' </summary>
    Private Sub StringToDatabaseType(ByVal sender As Object, ByVal cevent As ConvertEventArgs)
        If cevent.DesiredType Is GetType(DatabaseTypeEnum) Then
            Select Case CType(cevent.Value, String)
                Case DatabaseTypeEnum.Oracle.ToString
                    cevent.Value = DatabaseTypeEnum.Oracle
                Case DatabaseTypeEnum.Informix.ToString
                    cevent.Value = DatabaseTypeEnum.Informix
                Case DatabaseTypeEnum.SQLServer.ToString
                    cevent.Value = DatabaseTypeEnum.SQLServer
            End Select
        End If
    End Sub

    ''' <summary>
    ''' Attached to connDetails.PropertyChanged by BindToSageConnection.
    ''' </summary>
    Private Sub PropertyChanged(ByVal sender As Object, ByVal e As System.ComponentModel.PropertyChangedEventArgs)
        'Nothing right now
    End Sub

End Class
End Namespace
