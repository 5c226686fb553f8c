' Stand-in for Add-in Express (AddinExpress.MSO): the add-in module. Office creates it, then calls
' the members under "Office's calls" in this order: OnConnection, OnRibbonCreate,
' OnStartupComplete, and at the end OnBeginShutdown and OnDisconnection. The module raises its
' events from them. An exception thrown by an add-in handler is reported through OnError.
Imports System.ComponentModel
Imports System.Windows.Forms

Namespace AddinExpress.MSO

    <Flags>
    Public Enum ADXOfficeHostApp
        ohaExcel = 1
        ohaWord = 2
        ohaOutlook = 4
        ohaPowerPoint = 8
        ohaAccess = 16
    End Enum

    Public Class ADXErrorEventArgs
        Inherits EventArgs

        Public Sub New(adxError As Exception)
            Me.ADXError = adxError
        End Sub

        ''' <summary>The error Add-in Express caught; InnerException is the add-in's exception.</summary>
        Public ReadOnly Property ADXError As Exception
        Public Property Handled As Boolean
    End Class

    Partial Public Class ADXAddinModule
        Inherits Component

        Private Shared _currentInstance As ADXAddinModule
        Private ReadOnly _appEvents As New List(Of ADXExcelAppEvents)

        Public Event AddinInitialize(sender As Object, e As EventArgs)
        Public Event AddinStartupComplete(sender As Object, e As EventArgs)
        Public Event AddinBeginShutdown(sender As Object, e As EventArgs)
        Public Event AddinFinalize(sender As Object, e As EventArgs)
        Public Event OnRibbonBeforeCreate(sender As Object, ribbonId As String)
        Public Event OnError(e As ADXErrorEventArgs)

        Public Sub New()
            _currentInstance = Me
        End Sub

        Public Shared ReadOnly Property CurrentInstance As ADXAddinModule
            Get
                Return _currentInstance
            End Get
        End Property

        ''' <summary>The Office application the add-in runs in (an Excel.Application).</summary>
        Public ReadOnly Property HostApplication As Object

        ''' <summary>Keyboard shortcuts raise their Action only while this is True.</summary>
        Public Property HandleShortcuts As Boolean
        Public Property AddinName As String
        Public Property RegisterForAllUsers As Boolean
        Public Property SupportedApps As ADXOfficeHostApp

        ''' <summary>The container the module's components are created in; the designer code
        ''' overrides it.</summary>
        Public Overridable Function GetContainer() As IContainer
            Return Nothing
        End Function

        ''' <summary>COM registration of the add-in. There is no COM here: a host finds the add-in
        ''' by its assembly and ProgId instead, so nothing is written.</summary>
        Public Shared Sub ADXRegister(t As Type)
        End Sub

        Public Shared Sub ADXUnregister(t As Type)
        End Sub

        ''' <summary>Removes the module's controls from the host; the stand-in's controls live only
        ''' in the module, so there is nothing to remove.</summary>
        Public Overridable Sub UninstallControls()
        End Sub

        ''' <summary>Whether one of the host's own ribbon controls (by idMso) is enabled.</summary>
        Public Function GetRibbonControlEnabled(idMso As String) As Boolean
            Dim excel = TryCast(HostApplication, Global.Microsoft.Office.Interop.Excel.Application)
            Return excel Is Nothing OrElse excel.GetBuiltInControlEnabled(idMso)
        End Function

        ''' <summary>The module's components of one kind (ribbon tabs, command bars, ...).</summary>
        Public Function ComponentsOf(Of T)() As List(Of T)
            Dim container = GetContainer()
            If container Is Nothing Then Return New List(Of T)
            Return container.Components.OfType(Of T)().ToList()
        End Function

#Region "Office's calls"
        Public Sub OnConnection(application As Object)
            _HostApplication = application
            Dim excel = TryCast(application, Global.Microsoft.Office.Interop.Excel.Application)
            If excel IsNot Nothing Then
                For Each appEvents In ComponentsOf(Of ADXExcelAppEvents)()
                    appEvents.Connect(Me, excel)
                    _appEvents.Add(appEvents)
                Next
            End If
            Run(Sub() RaiseEvent AddinInitialize(Me, EventArgs.Empty))
        End Sub

        Public Sub OnRibbonCreate(ribbonId As String)
            Run(Sub() RaiseEvent OnRibbonBeforeCreate(Me, ribbonId))
        End Sub

        Public Sub OnStartupComplete()
            Run(Sub() RaiseEvent AddinStartupComplete(Me, EventArgs.Empty))
        End Sub

        Public Sub OnBeginShutdown()
            Run(Sub() RaiseEvent AddinBeginShutdown(Me, EventArgs.Empty))
        End Sub

        ''' <summary>The last call: after AddinFinalize the module is disposed with its
        ''' components.</summary>
        Public Sub OnDisconnection()
            Run(Sub() RaiseEvent AddinFinalize(Me, EventArgs.Empty))
            For Each appEvents In _appEvents
                appEvents.Disconnect()
            Next
            _appEvents.Clear()
            Run(AddressOf Dispose)
        End Sub

        ''' <summary>A key the user pressed in the host, written as the shortcut text ("Ctrl+F2");
        ''' True when a keyboard shortcut of the module took it.</summary>
        Public Function ProcessShortcut(shortcutText As String) As Boolean
            If Not HandleShortcuts Then Return False
            Dim normal = Function(s As String) s.Replace(" ", "").ToUpperInvariant()
            Dim shortcut = ComponentsOf(Of ADXKeyboardShortcut)().FirstOrDefault(Function(k) k.Enabled AndAlso normal(k.ShortcutText) = normal(shortcutText))
            If shortcut Is Nothing Then Return False
            Run(Sub() shortcut.RaiseAction())
            Return True
        End Function
#End Region

        ''' <summary>Runs an add-in handler as Office calls into the add-in: its exception goes to
        ''' OnError, and is shown when no handler marks it handled.</summary>
        Public Sub Run(action As Action)
            Try
                action()
            Catch ex As Exception
                Dim args As New ADXErrorEventArgs(New Exception("An error occurred in the add-in " & AddinName & ": " & ex.Message, ex))
                Try
                    RaiseEvent OnError(args)
                Catch inner As Exception
                    args.Handled = False
                End Try
                If Not args.Handled Then MessageBox.Show(ex.ToString(), If(AddinName, "Add-in error"))
            End Try
        End Sub

        ''' <summary>Runs a handler through the module that is running, or directly without one.</summary>
        Friend Shared Sub RunHandler(action As Action)
            If _currentInstance Is Nothing Then action() Else _currentInstance.Run(action)
        End Sub
    End Class

    ''' <summary>Excel's application events, as Add-in Express passes them on.</summary>
    Partial Public Class ADXExcelAppEvents
        Inherits Component

        Private _application As Global.Microsoft.Office.Interop.Excel.Application
        Private _module As ADXAddinModule

        Public Event SheetActivate(sender As Object, hostObj As Object)
        Public Event SheetSelectionChange(sender As Object, sheet As Object, range As Object)
        Public Event SheetBeforeRightClick(sender As Object, e As ADXExcelSheetBeforeEventArgs)
        Public Event WorkbookActivate(sender As Object, hostObj As Object)
        Public Event WindowActivate(sender As Object, hostObj As Object, window As Object)
        Public Event WorkbookBeforeClose(sender As Object, e As ADXHostBeforeActionEventArgs)
        Public Event CommandBarsUpdate(sender As Object, hostObj As Object)

        Public Sub New()
        End Sub

        Public Sub New(container As IContainer)
            container?.Add(Me)
        End Sub

        Friend Sub Connect(owner As ADXAddinModule, application As Global.Microsoft.Office.Interop.Excel.Application)
            _module = owner
            _application = application
            AddHandler application.SheetActivate, AddressOf OnSheetActivate
            AddHandler application.SheetSelectionChange, AddressOf OnSheetSelectionChange
            AddHandler application.SheetBeforeRightClick, AddressOf OnSheetBeforeRightClick
            AddHandler application.WorkbookActivate, AddressOf OnWorkbookActivate
            AddHandler application.WindowActivate, AddressOf OnWindowActivate
            AddHandler application.WorkbookBeforeClose, AddressOf OnWorkbookBeforeClose
            AddHandler application.CommandBars.OnUpdate, AddressOf OnCommandBarsUpdate
        End Sub

        Friend Sub Disconnect()
            If _application Is Nothing Then Return
            RemoveHandler _application.SheetActivate, AddressOf OnSheetActivate
            RemoveHandler _application.SheetSelectionChange, AddressOf OnSheetSelectionChange
            RemoveHandler _application.SheetBeforeRightClick, AddressOf OnSheetBeforeRightClick
            RemoveHandler _application.WorkbookActivate, AddressOf OnWorkbookActivate
            RemoveHandler _application.WindowActivate, AddressOf OnWindowActivate
            RemoveHandler _application.WorkbookBeforeClose, AddressOf OnWorkbookBeforeClose
            RemoveHandler _application.CommandBars.OnUpdate, AddressOf OnCommandBarsUpdate
            _application = Nothing
        End Sub

        Private Sub OnSheetActivate(sh As Object)
            _module.Run(Sub() RaiseEvent SheetActivate(Me, sh))
        End Sub

        Private Sub OnSheetSelectionChange(sh As Object, target As Global.Microsoft.Office.Interop.Excel.Range)
            _module.Run(Sub() RaiseEvent SheetSelectionChange(Me, sh, target))
        End Sub

        Private Sub OnSheetBeforeRightClick(sh As Object, target As Global.Microsoft.Office.Interop.Excel.Range, ByRef cancel As Boolean)
            Dim args As New ADXExcelSheetBeforeEventArgs(sh, target) With {.Cancel = cancel}
            _module.Run(Sub() RaiseEvent SheetBeforeRightClick(Me, args))
            cancel = args.Cancel
        End Sub

        Private Sub OnWorkbookActivate(wb As Global.Microsoft.Office.Interop.Excel.Workbook)
            _module.Run(Sub() RaiseEvent WorkbookActivate(Me, wb))
        End Sub

        Private Sub OnWindowActivate(wb As Global.Microsoft.Office.Interop.Excel.Workbook, wn As Global.Microsoft.Office.Interop.Excel.Window)
            _module.Run(Sub() RaiseEvent WindowActivate(Me, wb, wn))
        End Sub

        Private Sub OnWorkbookBeforeClose(wb As Global.Microsoft.Office.Interop.Excel.Workbook, ByRef cancel As Boolean)
            Dim args As New ADXHostBeforeActionEventArgs(wb) With {.Cancel = cancel}
            _module.Run(Sub() RaiseEvent WorkbookBeforeClose(Me, args))
            cancel = args.Cancel
        End Sub

        Private Sub OnCommandBarsUpdate()
            _module.Run(Sub() RaiseEvent CommandBarsUpdate(Me, _application))
        End Sub
    End Class

    Public Class ADXHostBeforeActionEventArgs
        Inherits EventArgs

        Public Sub New(hostObject As Object)
            Me.HostObject = hostObject
        End Sub

        Public ReadOnly Property HostObject As Object
        Public Property Cancel As Boolean
    End Class

    Public Class ADXExcelSheetBeforeEventArgs
        Inherits ADXHostBeforeActionEventArgs

        Public Sub New(sheet As Object, range As Object)
            MyBase.New(sheet)
            Me.Sheet = sheet
            Me.Range = range
        End Sub

        Public ReadOnly Property Sheet As Object
        Public ReadOnly Property Range As Object
    End Class

    ''' <summary>A key combination ("Ctrl+F2") whose Action the module raises while it handles
    ''' shortcuts.</summary>
    Partial Public Class ADXKeyboardShortcut
        Inherits Component

        Public Event Action(sender As Object)

        Public Sub New()
        End Sub

        Public Sub New(container As IContainer)
            container?.Add(Me)
        End Sub

        Public Property ShortcutText As String = ""
        Public Property SupportedApps As ADXOfficeHostApp
        Public Property Enabled As Boolean = True

        Friend Sub RaiseAction()
            RaiseEvent Action(Me)
        End Sub
    End Class
End Namespace
