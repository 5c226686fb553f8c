' Connection settings form that loads a connection section through an injected IConnectionConfig,
' binds its Sage connection settings to the inherited entry controls, and saves the section back.
' Initialise must run first, because it fills the section and Sage settings that testing, saving
' and SetUseMaster rely on. Any property change on the Sage settings sets a dirty flag. OK always
' saves, while exit asks about saving only when that flag is set. Connection tests go through the
' injected IConnectionServices.
Option Explicit On
Option Strict On

Namespace UserControls
Public Class SageConnectionExt
    Inherits SageConnectionEntry

#Region " Private Members "
    Private _ConnectionConfig As Configuration.IConnectionConfig
    Private _ConnectionServices As IConnectionServices
#End Region

#Region " Events "
    Public Event CloseSelected()
    Public Delegate Function TestConnectionDelegate(ByVal Sender As Object, ByVal e As TestConnectionEventArgs) As Exception
#End Region

#Region " Public Properties "
    Public Property ConnectionConfig() As Configuration.IConnectionConfig
        Get
            Return _ConnectionConfig
        End Get
        Set(ByVal Value As Configuration.IConnectionConfig)
            _ConnectionConfig = Value
        End Set
    End Property

    Public Property ConnectionServices() As IConnectionServices
        Get
            Return _ConnectionServices
        End Get
        Set(ByVal value As IConnectionServices)
            _ConnectionServices = value
        End Set
    End Property
#End Region

#Region " Private Variables "
    Private WithEvents _sageConnConfig As Configuration.SageConnectionConfig
    Protected Property SageConnConfig As Configuration.SageConnectionConfig
        Get
            Return _sageConnConfig
        End Get
        Set(value As Configuration.SageConnectionConfig)
            _sageConnConfig = value
        End Set
    End Property

    ''' <summary>
    ''' Set by any property change on the Sage settings and cleared by SaveData; DoExit prompts only
    ''' while this is True.
    ''' </summary>
    Private _dataChanged As Boolean = False
    Private _connSection As Configuration.ConnectionSection = Nothing
#End Region


#Region " Public Support Methods "
    Friend Overridable Sub Initialise()
        Try

            ' A failure to read the section is not fatal: the user is told and an empty section is
            ' used instead, so the form still opens with blank settings.
            Try
                _connSection = ConnectionConfig.GetSection()
            Catch ex As Exception
                MessageBox.Show("Error loading connections file:" & ex.Message)
                _connSection = New Configuration.ConnectionSection()
            End Try

            _sageConnConfig = _connSection.SageConnectionConfig

            AddHandler _sageConnConfig.PropertyChanged, AddressOf PropertyChanged

            BindToSageConnection(_sageConnConfig)
        Catch ex As Exception
            ' Any other setup failure, such as during binding, is shown to the user rather than
            ' rethrown.
            Dim errorDisplay As New Excelerator.Forms.ErrorMessageDisplay()
            errorDisplay.Display(ex)
        End Try
    End Sub

    Friend Sub SetUseMaster(ByVal useMaster As Boolean)
        ' _connSection is Nothing until Initialise runs, so this must be called after it.
        _connSection.UseMaster = useMaster
    End Sub

    Private Sub PropertyChanged(ByVal sender As Object, ByVal e As System.ComponentModel.PropertyChangedEventArgs) Handles _sageConnConfig.PropertyChanged
        _dataChanged = True
    End Sub

    Protected Overrides Sub CmdTestClick()
        TestConnection()
    End Sub

    Protected Overridable Function TestConnection() As Boolean
        ' New Boolean() starts as False; the result becomes True only when the test call returns
        ' without throwing.
        Dim result As New Boolean()
        Try
            RunTestConnection()
            MsgBox("Connection test successful!.", MsgBoxStyle.Information, "Success...")
            result = True
        Catch ex As Exception
            Dim errorDisplay As New Excelerator.Forms.ErrorMessageDisplay()
            errorDisplay.Display(ex)
            result = False
        End Try

        Return result

    End Function

    Protected Overridable Sub RunTestConnection()
        ' Tests the settings currently held by the form, so unsaved edits are what get tested.
        ConnectionServices.TestConnection(_sageConnConfig)
    End Sub

    Protected Overrides Sub DoOK()
        ' Saves whether or not anything changed, then lets the base class finish closing.
        SaveData()
        MyBase.DoOK()
    End Sub

    Protected Overrides Sub DoExit()

        Dim continueExit As Boolean = True

        ' Yes saves and then exits, No exits and discards the edits, and Cancel keeps the form
        ' open; with no changes the form exits without asking.
        If (_dataChanged) Then
            Dim result As DialogResult = MessageBox.Show(Me, "Save changes?", "Save data", MessageBoxButtons.YesNoCancel)
            If result = DialogResult.Yes Then
                SaveData()
                _dataChanged = False
            End If
            If result = DialogResult.Cancel Then
                continueExit = False
            End If
        End If

        If continueExit Then MyBase.DoExit()

    End Sub

    Private Sub SaveData()
        ' Writes the whole section, including the UseMaster flag set through SetUseMaster.
        ConnectionConfig.SaveSection(_connSection)
        _dataChanged = False
    End Sub
#End Region

#Region " Event Controls "
    Private Sub SageConnection_VisibleChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.VisibleChanged

    End Sub
#End Region

End Class


End Namespace
