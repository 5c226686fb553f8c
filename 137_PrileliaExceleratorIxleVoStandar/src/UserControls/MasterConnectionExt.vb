' Edits the master connection settings in a form control built on MasterConnectionEntry, using
' injected data-access, configuration and connection-service objects. Initialise loads the
' connection section through ConnectionConfig, binds its master connection details to the entry
' fields and watches them for changes. Those changes set a dirty flag. OK always saves before
' closing, while Exit asks about saving only when the flag is set. The three injected properties
' must be assigned before Initialise or the tests and saves are used.
Imports Prilelia.Excelerator.IxleVo.Standard.Data
Imports Prilelia.Excelerator.IxleVo.Standard.Configuration
Imports Prilelia.IxleVo.Common.SageConfiguration
Imports System.ComponentModel

Namespace UserControls
Partial Public Class MasterConnectionExt
    Inherits MasterConnectionEntry

    Public Delegate Function TestConnectionDelegate(Sender As Object, e As TestConnectionEventArgs) As Exception
    Private _ExcelCompaniesDAO As IExcelCompaniesDAO
    Private _ConnectionConfig As IConnectionConfig
    Private _ConnectionServices As IConnectionServices
    Public Event CloseSelected()

    ''' <summary>
    ''' Set by any property change on the bound connection details and cleared after each save, so
    ''' DoExit can skip the prompt when nothing was edited.
    ''' </summary>
    Private _dataChanged As Boolean = False
    Private WithEvents _connConfig As DBConnectionDetails
    Private _connSection As ConnectionSection = Nothing
    Public Sub New()
        MyBase.New()
        InitializeComponent()
    End Sub

    Public Property ExcelCompaniesDAO As IExcelCompaniesDAO
        Set(value As IExcelCompaniesDAO)
            _ExcelCompaniesDAO = value
        End Set
        Get
            Return _ExcelCompaniesDAO
        End Get
    End Property

    Public Property ConnectionConfig As IConnectionConfig
        Set(value As IConnectionConfig)
            _ConnectionConfig = value
        End Set
        Get
            Return _ConnectionConfig
        End Get
    End Property

    Public Property ConnectionServices As IConnectionServices
        Set(value As IConnectionServices)
            _ConnectionServices = value
        End Set
        Get
            Return _ConnectionServices
        End Get
    End Property

    ''' <summary>
    ''' If GetSection throws, the error is shown and a new ConnectionSection is used instead, so a
    ''' later save writes that section rather than the file's contents.
    ''' </summary>
    Friend Overridable Sub Initialise()

        Try
            Try
                _connSection = ConnectionConfig.GetSection
            Catch ex As Exception
                MessageBox.Show("Error loading connections file:" & ex.Message)
                _connSection = New ConnectionSection
            End Try

            _connConfig = _connSection.MasterConnectionConfig

            ' Removing before adding leaves one subscription even when Initialise runs more than
            ' once.
            RemoveHandler _connConfig.PropertyChanged, AddressOf PropertyChanged
            AddHandler _connConfig.PropertyChanged, AddressOf PropertyChanged
            Me.BindToSageConnection(_connConfig)
        Catch ex As Exception
            Dim msg As New Prilelia.Excelerator.Forms.ErrorMessageDisplay
            msg.Display(ex)
        End Try

    End Sub

    Private Sub PropertyChanged(sender As Object, e As PropertyChangedEventArgs) Handles _connConfig.PropertyChanged
        _dataChanged = True
    End Sub

    ''' <summary>
    ''' Returns True only when TestConnection returns without throwing; any exception is displayed
    ''' and gives False.
    ''' </summary>
    Protected Overrides Function TestConnection() As Boolean

        Try
            ConnectionServices.TestConnection(_connConfig)
            MsgBox("Connection test successful!.", MsgBoxStyle.Information, "Success...")
            Return True
        Catch exp As Exception
            Dim msg As New Prilelia.Excelerator.Forms.ErrorMessageDisplay
            msg.Display(exp)
            Return False
        End Try

    End Function

    Protected Overrides Sub DoOK()
        SaveData()
        MyBase.DoOK()
    End Sub

    ''' <summary>
    ''' Yes saves and exits, No exits without saving, and Cancel keeps the control open.
    ''' </summary>
    Protected Overrides Sub DoExit()
        Dim canExit As Boolean = True
        If _dataChanged Then
            Dim answer As DialogResult = MessageBox.Show(Me, "Save changes?", "Save data", MessageBoxButtons.YesNoCancel)
            If answer = DialogResult.Yes Then
                SaveData()
                _dataChanged = False
            End If
            If answer = DialogResult.Cancel Then
                canExit = False
            End If
        End If

        If canExit = True Then
            MyBase.DoExit()
        End If
    End Sub

    ''' <summary>
    ''' The dirty flag is cleared only after SaveSection returns, so a failed save leaves it set.
    ''' </summary>
    Private Sub SaveData()
        ConnectionConfig.SaveSection(_connSection)
        _dataChanged = False
    End Sub
End Class
End Namespace
