' A Windows Forms control for editing a Sage connection configuration. BindToSageConnection links
' a SageConnectionConfig to the child connection details, the SQL owner box and one text box per
' module. The advanced checkbox collapses or expands the module and SQL owner rows. The OK, Exit
' and Test clicks on the button panel are forwarded to delegates that the host sets, and a missing
' delegate throws when its button is clicked.
Imports System.ComponentModel
Imports System.Data.SqlClient
Imports Prilelia.Excelerator.IxleVo.Standard.Configuration
Imports Prilelia.Excelerator.IxleVo.Standard.UserControls.DBDetailsEntry
Imports Prilelia.IxleVo.Common.Types
Imports Prilelia.IxleVo.Common.Types.Interfaces

Namespace UserControls
Public Class SageConnectionEntry

    Public Property ShowConnection As Boolean
    ''' <summary>
    ''' Optional callback raised after SetRowsStatus resizes rows, so the host can adjust its own
    ''' layout.
    ''' </summary>
    Friend Property LayoutChanged As Action
    Public Property ExitHandler As Action
    Public Property OKHandler As Action

    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

    End Sub
    Public Delegate Function TestConnectionDelegate() As Boolean
    Public Property TestConnectionHandler As TestConnectionDelegate

    Public Property ShowAdvanced As Boolean
    Public Property CtlEnabled As Boolean
        Get
            Return Enabled
        End Get
        Set(ByVal Value As Boolean)
            Enabled = Value
        End Set
    End Property

    ''' <summary>
    ''' Called by ConnectionDetails through the delegate registered at load. It enables the SQL
    ''' owner box for SQL Server and Oracle and disables it for SpecialiseReports; any other value
    ''' leaves the box unchanged.
    ''' </summary>
    Private Sub DatabaseTypeChanged(newSystem As DatabaseTypeEnum)

        Select Case newSystem
            Case DatabaseTypeEnum.SpecialiseReports

                txtSQLOwner.Enabled = False
            Case DatabaseTypeEnum.MSSQLServer

                ' need to specify SQL owner
                txtSQLOwner.Enabled = True
            Case DatabaseTypeEnum.Oracle

                ' need to specify SQL owner
                txtSQLOwner.Enabled = True

        End Select
    End Sub

    Public Sub SetShowAdvanced()
        ' Advanced rows start expanded when module data or an SQL owner already exists. Or does
        ' not short-circuit, so DataEntered is always evaluated.
        chkShowAdvanced.Checked = DbModules1.DataEntered() Or Not String.IsNullOrEmpty(txtSQLOwner.Text)
    End Sub
    Private Sub UserControlLoad(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load

        ConnectionDetails.DatabaseTypeChangedHandler = New DatabaseTypeChangedDelegate(AddressOf DatabaseTypeChanged)
    End Sub

#Region "Property Procedures"

    <Browsable(True)> _
    Public Property CtlBackColor() As Integer
        Get
            ' Exposes the colour as an OLE integer; setting it converts back with FromOle.
            Return System.Drawing.ColorTranslator.ToOle(Me.BackColor)
        End Get
        Set(ByVal value As Integer)
            Me.BackColor = System.Drawing.ColorTranslator.FromOle(value)
        End Set
    End Property

    Private Sub UserControl_Terminate()

    End Sub

    Protected Overridable Sub CmdTestClick() Handles ButtonPanel1.TestClicked

        TestConnection()

    End Sub

    Private Sub TestConnection()

        If TestConnectionHandler Is Nothing Then
            Throw New Exception("No TestConnectionHandler set")
        End If

        ' The Boolean result of the handler is discarded here.
        TestConnectionHandler.Invoke()
    End Sub
    Private Sub ChkShowAdvancedCheckedChanged(sender As Object, e As EventArgs) Handles chkShowAdvanced.CheckedChanged

        SetRowsStatus()

    End Sub

    Private Sub CmdOKClick() Handles ButtonPanel1.OKClicked
        DoOK()
    End Sub

    Protected Overridable Sub DoOK()
        If OKHandler Is Nothing Then
            Throw New Exception("OKHandler not set")
        End If

        OKHandler.Invoke()
    End Sub

    Protected Overridable Sub DoExit() Handles ButtonPanel1.ExitClicked
        If ExitHandler Is Nothing Then
            Throw New Exception("ExitHandler not set")
        End If
        ExitHandler.Invoke()
    End Sub

    Friend Sub SetRowsStatus()

        ' Rows are collapsed to zero absolute height rather than hiding the controls. Each row
        ' index is read from the control's current position, so reordering the panel does not
        ' break this.
        Dim aNumber As Integer = TableLayoutPanel1.GetRow(DbModules1)
        If chkShowAdvanced.Checked Then
            TableLayoutPanel1.RowStyles(aNumber) = New RowStyle(SizeType.AutoSize)
        Else
            TableLayoutPanel1.RowStyles(aNumber) = New RowStyle(SizeType.Absolute, 0)
        End If
        aNumber = TableLayoutPanel1.GetRow(pnlSQLOwner)
        If chkShowAdvanced.Checked Then
            TableLayoutPanel1.RowStyles(aNumber) = New RowStyle(SizeType.AutoSize)
        Else
            TableLayoutPanel1.RowStyles(aNumber) = New RowStyle(SizeType.Absolute, 0)
        End If
        If LayoutChanged IsNot Nothing Then
            LayoutChanged.Invoke()
        End If
    End Sub

    Public Property DataChanged As Boolean

    Private Sub PropertyChanged(sender As Object, e As PropertyChangedEventArgs)

    End Sub

    Private _modulesAdded As Boolean = False
    ''' <summary>
    ''' Kept so the PropertyChanged subscription can be removed on rebind or dispose.
    ''' </summary>
    Private _boundSageConn As SageConnectionConfig

    Private Sub SageConnectionEntryDisposed(sender As Object, e As EventArgs) Handles MyBase.Disposed
        If _boundSageConn IsNot Nothing Then
            ' Detaching stops the config from keeping a reference to this disposed control.
            RemoveHandler _boundSageConn.PropertyChanged, AddressOf PropertyChanged
            _boundSageConn = Nothing
        End If
    End Sub

    Public Sub BindToSageConnection(sageConn As SageConnectionConfig)

        ConnectionDetails.BindToSageConnection(sageConn)

        ' Clearing first matters because adding a second binding for the same Text property
        ' throws.
        txtSQLOwner.DataBindings.Clear()
        txtSQLOwner.DataBindings.Add("Text", sageConn, "SQLOwner")

        ' The previous config is unsubscribed first, so repeated binds do not stack handlers.
        If _boundSageConn IsNot Nothing Then
            RemoveHandler _boundSageConn.PropertyChanged, AddressOf PropertyChanged
        End If
        AddHandler sageConn.PropertyChanged, AddressOf PropertyChanged
        _boundSageConn = sageConn

        With DbModules1

            .InitialiseModuleList(sageConn.AvailableModules)
            ' Add new module configs as required
            For Each aModule As String In sageConn.AvailableModules
                If Not sageConn.Modules.Contains(aModule) Then
                    Dim moduleConfig = New Prilelia.IxleVo.Common.SageConfiguration.ModuleConfig() With {
                            .ModuleName = [Enum].Parse(GetType(SageModules), aModule)
                        }
                    sageConn.Modules.Add(moduleConfig)

                End If

            Next

            'modules
            For Each [module] In sageConn.Modules
                ' Controls are found by name, such as txtModule_ plus the module name. If no such
                ' control exists, the indexer returns Nothing and this call fails.
                .TableLayoutPanel1.Controls("txtModule_" & [module].ModuleName.ToString()).DataBindings.Clear()
                .TableLayoutPanel1.Controls("txtModule_" & [module].ModuleName.ToString()).DataBindings.Add("Text", [module], "Configuration")

            Next
        End With
        _modulesAdded = True
        ' This runs after the bindings so that the SQL owner text is filled. Changing Checked only
        ' raises CheckedChanged when the value differs, so SetRowsStatus is called explicitly to
        ' apply the layout either way.
        SetShowAdvanced()
        SetRowsStatus()

    End Sub
    Private Sub ButtonPanel1_ExitClicked() Handles ButtonPanel1.ExitClicked
    End Sub

#End Region
End Class
End Namespace
