' Connects an Add-in Express Excel add-in to an Autofac container and relays Excel activity as
' events. CreateExceleratorLoader builds the container once, on first need: it registers this
' module, the Excel application, the ribbon tab and the 32-pixel image list, then resolves the
' loader, event publisher and product state into fields. Excel application events are turned into
' published spreadsheet events. Events published through the container come back to the Handle
' methods, which clear the cached context menu list, stop fast entry, drive the status bar or
' switch DisplayAlerts. The public Invoke methods pass a type name and method name to the loader
' and turn its results into COM Collections.
Imports Autofac.Events
Imports Prilelia.Excelerator.Types.Events
Imports Autofac
Imports Prilelia.Excelerator.Sage200.Shared
Imports Prilelia.Excelerator.Shared
Imports System.ComponentModel
Imports Prilelia.DTO.Base
Imports Prilelia.Excelerator.UI
Imports Prilelia.Wpf
Imports System.Reflection

''' <summary>
''' The Guid and ProgId attributes give the COM identity under which Excel finds the add-in;
''' AddinRegister and AddinUnregister receive this type during COM registration.
''' </summary>
<System.Runtime.InteropServices.Guid("72BD6968-C4C4-45BD-BCC8-EF85E3B54FAC"), System.Runtime.InteropServices.ProgId("Prilelia_Excelerator_Sage200_SharedAddin.AddinModule")>
Public Class AddinModule
    Inherits AddinExpress.MSO.ADXAddinModule
    Implements IHandleEvent(Of BrowseMarkerChangedEvent)
    Implements IHandleEvent(Of StopAllFastEntryEvent)
    Implements IHandleEvent(Of ShowProgressEvent)
    Implements IHandleEvent(Of BulkSpreadsheetProcessingEvent)

    Private _ThisAddinName As String = "Prilelia Sage 200 Standard Addin"
    ''' <summary>
    ''' Appended to the ribbon tab Id and to the context menu CommandBarTag so both carry this
    ''' add-in's suffix; field initialisers run before the constructor body, so the value is set
    ''' before InitializeComponent reads it.
    ''' </summary>
    Private _TagPostFix As String = "PrileliaSage200Standard"

    Private WithEvents imgIcon As System.Windows.Forms.ImageList
    Private WithEvents AdxExcelEvents As AddinExpress.MSO.ADXExcelAppEvents
    Private WithEvents img32 As System.Windows.Forms.ImageList
    Protected WithEvents ExcelCommandBarContextMenu As AddinExpress.MSO.ADXContextMenu
    Protected WithEvents img16 As System.Windows.Forms.ImageList
    Protected WithEvents AdxKeyboardShortcut1 As AddinExpress.MSO.ADXKeyboardShortcut

    ''' <summary>
    ''' Set to Nothing on workbook activate, window activate and every BrowseMarkerChangedEvent.
    ''' </summary>
    Protected Property _contextMenuList As List(Of Prilelia.Excelerator.Shared.SubMenuItem)
    ''' <summary>
    ''' Raised only by ResetPanes, and only when the active window caption differs from the last one
    ''' recorded.
    ''' </summary>
    Public Event WindowActivate()

    ''' <summary>
    ''' Required by the Visual Studio Add-in Designer
    ''' </summary>
    Protected components As System.ComponentModel.IContainer

    ''' <summary>
    ''' Holds the last edit state that was published, so CommandBarsUpdate publishes only when the
    ''' state flips.
    ''' </summary>
    Private _wasEditing As Boolean = False
    Private _contextMenuProvider As ContextMenuProvider
    ''' <summary>
    ''' Stays Nothing until CreateExceleratorLoader has built the container, which is why the Excel
    ''' event handlers check it before publishing.
    ''' </summary>
    Private _eventPublisher As IEventPublisher
    Private _productState As IProductState

    ''' <summary>
    ''' Acts as the once-only guard: while it is Nothing, CreateExceleratorLoader builds a new
    ''' container.
    ''' </summary>
    Protected ExceleratorLoader As ExceleratorLoader
    Private _currentWindow As String
    ''' <summary>
    ''' False until ResetPanes has stored the first caption, so the first window seen never raises
    ''' WindowActivate.
    ''' </summary>
    Private _windowNameSet As Boolean
    ''' <summary>
    ''' Keeps the user's DisplayStatusBar setting from when progress was shown, so hiding the
    ''' progress puts it back.
    ''' </summary>
    Private _statusBarDisplayed As Boolean

    Private Shared ReadOnly logger As log4net.ILog = log4net.LogManager.GetLogger("Logger")

    Public Shared Shadows ReadOnly Property CurrentInstance As AddinModule
        Get
            ' CType returns Nothing when the base instance is Nothing, and throws when the base
            ' instance is of another type.
            Return CType(AddinExpress.MSO.ADXAddinModule.CurrentInstance, AddinModule)
        End Get
    End Property

    ''' <summary>
    ''' Supplies the Autofac module that CreateExceleratorLoader registers before any other
    ''' registration.
    ''' </summary>
    Protected Function CreateProductContainerObject() As Autofac.Module
        Dim resolver As New Prilelia.Sage200.Server.Core.AssemblyResolver
        Return New ModuleProvider
    End Function

    Private ReadOnly Property ThisAddinName As String
        Get
            Return _ThisAddinName
        End Get
    End Property

    Private ReadOnly Property TagPostFix As String
        Get
            Return _TagPostFix
        End Get
    End Property

    Public Overrides Function GetContainer() As System.ComponentModel.IContainer
        ' Created lazily; components owns the designer components and is disposed by Dispose.
        If components Is Nothing Then components = New System.ComponentModel.Container
        Return components
    End Function

    <System.Runtime.InteropServices.ComRegisterFunction> _
    Public Shared Sub AddinRegister(ByVal t As Type)
        AddinExpress.MSO.ADXAddinModule.ADXRegister(t)
    End Sub

    <System.Runtime.InteropServices.ComUnregisterFunction> _
    Public Shared Sub AddinUnregister(ByVal t As Type)
        AddinExpress.MSO.ADXAddinModule.ADXUnregister(t)
    End Sub

    Public Overrides Sub UninstallControls()
        MyBase.UninstallControls()
    End Sub

    Public ReadOnly Property ExcelApp As Microsoft.Office.Interop.Excel.Application
        Get
            Return HostApplication
        End Get
    End Property

    Private Sub SharedAddinModuleAddinInitialize(ByVal sender As Object, ByVal e As EventArgs) Handles Me.AddinInitialize
        ' Turns on Add-in Express shortcut handling, which the Ctrl+F2 ADXKeyboardShortcut needs
        ' in order to raise its Action.
        MyBase.HandleShortcuts = True

    End Sub

    Private Sub SharedAddinModule_AddinStartupComplete(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.AddinStartupComplete
        EnableDisableButtons(True)
    End Sub

    Private Sub EnableDisableButtons(ByVal value As Boolean)
    End Sub

    ''' <summary>
    ''' Used as a SingleInstance factory in the container, so it runs at most once per container;
    ''' the tab is limited to the Excel workbook ribbon.
    ''' </summary>
    Protected Function CreateRibbon() As AddinExpress.MSO.ADXRibbonTab
        Dim tab As AddinExpress.MSO.ADXRibbonTab = New AddinExpress.MSO.ADXRibbonTab(Me.components)
        ' 
        ' tab
        ' 

        tab.Caption = "Caption"
        tab.Id = "adxRibbonTab_74f88dfc61d0433a9ea0e70601960b9" & TagPostFix
        tab.Ribbons = CType(AddinExpress.MSO.ADXRibbons.adxrExcelWorkbook, AddinExpress.MSO.ADXRibbons)
        Return tab
    End Function

    Protected Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(MyBase.GetType())
        Me.imgIcon = New System.Windows.Forms.ImageList(Me.components)
        Me.AdxExcelEvents = New AddinExpress.MSO.ADXExcelAppEvents(Me.components)
        Me.AdxKeyboardShortcut1 = New AddinExpress.MSO.ADXKeyboardShortcut(Me.components)
        Me.img32 = New System.Windows.Forms.ImageList(Me.components)
        Me.ExcelCommandBarContextMenu = New AddinExpress.MSO.ADXContextMenu(Me.components)
        Me.img16 = New System.Windows.Forms.ImageList(Me.components)
        '
        'imgIcon
        '
        Me.imgIcon.ImageStream = CType(resources.GetObject("imgIcon.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.imgIcon.TransparentColor = System.Drawing.Color.Transparent
        Me.imgIcon.Images.SetKeyName(0, "Excel.png")
        Me.imgIcon.Images.SetKeyName(1, "changecompany.png")
        Me.imgIcon.Images.SetKeyName(2, "settings.png")
        Me.imgIcon.Images.SetKeyName(3, "ClearAll.png")
        Me.imgIcon.Images.SetKeyName(4, "Validate.ico")
        Me.imgIcon.Images.SetKeyName(5, "download.png")
        Me.imgIcon.Images.SetKeyName(6, "post.png")
        Me.imgIcon.Images.SetKeyName(7, "history_32.png")
        Me.imgIcon.Images.SetKeyName(8, "APPS Info.ico")
        Me.imgIcon.Images.SetKeyName(9, "Connections-64.png")
        Me.imgIcon.Images.SetKeyName(10, "tools2.png")
        Me.imgIcon.Images.SetKeyName(11, "CopyPW.jpg")
        Me.imgIcon.Images.SetKeyName(12, "1302085014_Renapng")
        Me.imgIcon.Images.SetKeyName(13, "options-icon.png")
        Me.imgIcon.Images.SetKeyName(14, "start.jpg")
        Me.imgIcon.Images.SetKeyName(15, "login.png")
        Me.imgIcon.Images.SetKeyName(16, "logout.png")
        Me.imgIcon.Images.SetKeyName(17, "Delete.png")
        '
        'AdxKeyboardShortcut1
        '
        Me.AdxKeyboardShortcut1.ShortcutText = "Ctrl+F2"
        Me.AdxKeyboardShortcut1.SupportedApps = AddinExpress.MSO.ADXOfficeHostApp.ohaExcel
        '
        'img32
        '
        Me.img32.ImageStream = CType(resources.GetObject("img32.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.img32.TransparentColor = System.Drawing.Color.Transparent
        Me.img32.Images.SetKeyName(0, "Excel.png")
        Me.img32.Images.SetKeyName(1, "Company.png")
        Me.img32.Images.SetKeyName(2, "Settings.png")
        Me.img32.Images.SetKeyName(3, "Clear16.png")
        Me.img32.Images.SetKeyName(4, "Validate.png")
        Me.img32.Images.SetKeyName(5, "Download.png")
        Me.img32.Images.SetKeyName(6, "SaveToSage.png")
        Me.img32.Images.SetKeyName(7, "History.png")
        Me.img32.Images.SetKeyName(8, "Info.png")
        Me.img32.Images.SetKeyName(9, "Connections.png")
        Me.img32.Images.SetKeyName(10, "Tools.png")
        Me.img32.Images.SetKeyName(11, "Copy.png")
        Me.img32.Images.SetKeyName(12, "Renapng")
        Me.img32.Images.SetKeyName(13, "Options.png")
        Me.img32.Images.SetKeyName(14, "Start.png")
        Me.img32.Images.SetKeyName(15, "Login.png")
        Me.img32.Images.SetKeyName(16, "Logout.png")
        Me.img32.Images.SetKeyName(17, "Delete.png")
        Me.img32.Images.SetKeyName(18, "Design.png")
        Me.img32.Images.SetKeyName(19, "Licence.png")
        Me.img32.Images.SetKeyName(20, "Calculator.png")
        Me.img32.Images.SetKeyName(21, "Stop.png")
        Me.img32.Images.SetKeyName(22, "SaveToFile.png")
        Me.img32.Images.SetKeyName(23, "VAT.png")
        Me.img32.Images.SetKeyName(24, "Help.png")
        '
        'ExcelCommandBarContextMenu
        '
        Me.ExcelCommandBarContextMenu.CommandBarName = "Cell"
        CType(Me.ExcelCommandBarContextMenu, AddinExpress.MSO.ADXCommandBar).CommandBarTag = "aacab475-dd02-4396-97cc-ea71ce89ddf1" & TagPostFix
        Me.ExcelCommandBarContextMenu.SupportedApp = AddinExpress.MSO.ADXOfficeHostApp.ohaExcel
        Me.ExcelCommandBarContextMenu.SupportedApps = AddinExpress.MSO.ADXOfficeHostApp.ohaExcel
        CType(Me.ExcelCommandBarContextMenu, AddinExpress.MSO.ADXCommandBar).Temporary = True
        CType(Me.ExcelCommandBarContextMenu, AddinExpress.MSO.ADXCommandBar).UpdateCounter = 5
        '
        'img16
        '
        Me.img16.ImageStream = CType(resources.GetObject("img16.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.img16.TransparentColor = System.Drawing.Color.Transparent
        Me.img16.Images.SetKeyName(0, "Excel.png")
        Me.img16.Images.SetKeyName(1, "Company.png")
        Me.img16.Images.SetKeyName(2, "Settings.png")
        Me.img16.Images.SetKeyName(3, "Clear16.png")
        Me.img16.Images.SetKeyName(4, "Validate.png")
        Me.img16.Images.SetKeyName(5, "Download.png")
        Me.img16.Images.SetKeyName(6, "SaveToSage.png")
        Me.img16.Images.SetKeyName(7, "History.png")
        Me.img16.Images.SetKeyName(8, "Info.png")
        Me.img16.Images.SetKeyName(9, "Connections.png")
        Me.img16.Images.SetKeyName(10, "Tools.png")
        Me.img16.Images.SetKeyName(11, "Copy.png")
        Me.img16.Images.SetKeyName(12, "Renapng")
        Me.img16.Images.SetKeyName(13, "Options.png")
        Me.img16.Images.SetKeyName(14, "Start.png")
        Me.img16.Images.SetKeyName(15, "Login.png")
        Me.img16.Images.SetKeyName(16, "Logout.png")
        Me.img16.Images.SetKeyName(17, "Delete.png")
        Me.img16.Images.SetKeyName(18, "Design.png")
        Me.img16.Images.SetKeyName(19, "Licence.png")
        Me.img16.Images.SetKeyName(20, "Calculator.png")
        Me.img16.Images.SetKeyName(21, "Stop.png")
        Me.img16.Images.SetKeyName(22, "SaveToFile.png")
        Me.img16.Images.SetKeyName(23, "VAT.png")
        Me.img16.Images.SetKeyName(24, "Help.png")
        '
        'AddinModule
        '
        Me.AddinName = ThisAddinName
        Me.RegisterForAllUsers = True
        Me.SupportedApps = AddinExpress.MSO.ADXOfficeHostApp.ohaExcel

    End Sub

    ''' <summary>
    ''' Calling CreateExceleratorLoader here builds the container on the first call, then runs the
    ''' module button found by caption and method name.
    ''' </summary>
    Public Sub InvokeMenuOption(containerAssembly As String, moduleCaption As String, methodName As String)
        CreateExceleratorLoader.RunModuleButton(moduleCaption, methodName)
    End Sub

    ''' <summary>
    ''' typeFound is set by the loader; when the type exists, the method's result is returned as is,
    ''' even Nothing, so a Nothing result differs from the exception raised for an unknown type.
    ''' </summary>
    Public Function InvokeExceleratorMethod(factoryAssemblyType As String, methodName As String, ParamArray args() As Object) As Object
        Dim typeFound As Boolean
        Dim result = CreateExceleratorLoader.RunAssemblyTypesMethod(factoryAssemblyType, methodName, typeFound, args)
        If typeFound Then
            Return result
        Else
            Throw New Prilelia.Excelerator.Types.Exceptions.ExceleratorException(String.Format("Assembly type {0} not found", factoryAssemblyType))
        End If
    End Function

    ''' <summary>
    ''' The method must return a List(Of ErrorMessageDTO); any other type, or a Nothing result,
    ''' fails the TryCast and raises an exception. Each DTO is copied into a COMErrorMessage inside
    ''' a VB Collection for COM callers, so an empty list gives an empty Collection.
    ''' </summary>
    Public Function InvokeValidationMethod(factoryAssemblyType As String, methodName As String, ParamArray args() As Object) As Collection
        Dim iErrors As New Collection
        Dim typeFound As Boolean
        Dim result = CreateExceleratorLoader.RunAssemblyTypesMethod(factoryAssemblyType, methodName, typeFound, args)
        If typeFound Then
            Dim errorList = TryCast(result, List(Of ErrorMessageDTO))
            If errorList Is Nothing Then
                Throw New Prilelia.Excelerator.Types.Exceptions.ExceleratorException(String.Format("Method {0} does not return a validation list", methodName))
            End If
            errorList.ForEach(Sub(x) iErrors.Add(New COMErrorMessage With {.MessageID = x.MessageId, .Description = x.Description}))
            Return iErrors
        Else
            Throw New Prilelia.Excelerator.Types.Exceptions.ExceleratorException(String.Format("Assembly type {0} not found", factoryAssemblyType))
        End If
    End Function

    ''' <summary>
    ''' Works like InvokeValidationMethod, except the result must be a MainBusinessDTO and the
    ''' errors are taken from its ErrorList.
    ''' </summary>
    Public Function InvokeSaveMethod(factoryAssemblyType As String, methodName As String, ParamArray args() As Object) As Collection
        Dim iErrors As New Collection
        Dim typeFound As Boolean
        Dim result = CreateExceleratorLoader.RunAssemblyTypesMethod(factoryAssemblyType, methodName, typeFound, args)
        If typeFound Then
            Dim saveResult = TryCast(result, MainBusinessDTO)
            If saveResult Is Nothing Then
                Throw New Prilelia.Excelerator.Types.Exceptions.ExceleratorException(String.Format("Method {0} does not return a save result", methodName))
            End If
            saveResult.ErrorList.ForEach(Sub(x) iErrors.Add(New COMErrorMessage With {.MessageID = x.MessageId, .Description = x.Description}))
            Return iErrors
        Else
            Throw New Prilelia.Excelerator.Types.Exceptions.ExceleratorException(String.Format("Assembly type {0} not found", factoryAssemblyType))
        End If
    End Function

    Private Sub AdxKeyboardShortcut1_Action(sender As Object) Handles AdxKeyboardShortcut1.Action
        ' The result tuple holds success in Item1; on failure, Item2 and Item3 go into a
        ' BusinessErrorEvent. Calling CreateExceleratorLoader first means the container exists
        ' before _eventPublisher is used.
        Dim browseResult = CreateExceleratorLoader().InvokeBrowse()
        If Not browseResult.Item1 Then _eventPublisher.Publish(New BusinessErrorEvent(browseResult.Item2, browseResult.Item3))
    End Sub

    ''' <summary>
    ''' CommandBarsUpdate fires often, so the current state is compared with _wasEditing; because
    ''' that starts False, the first event published is the switch into editing.
    ''' </summary>
    Private Sub AdxExcelEvents_CommandBarUpdate(sender As Object, hostObj As Object) Handles AdxExcelEvents.CommandBarsUpdate
        Dim curEditing As Boolean = IsEditing()
        If curEditing <> _wasEditing Then
            If _eventPublisher IsNot Nothing Then _eventPublisher.Publish(New SpreadsheetEditStateChangedEvent(curEditing))
            _wasEditing = curEditing
        End If
    End Sub

    Private Function IsEditing() As Boolean
        ' Treats a disabled built-in FileNewDefault ribbon control as the sign that a cell is in
        ' edit mode.
        Return Not GetRibbonControlEnabled("FileNewDefault")
    End Function

    Private Sub AdxExcelEvents_SheetActivate(sender As Object, hostObj As Object) Handles AdxExcelEvents.SheetActivate
        SendStateChangedEvent()
    End Sub

    Private Sub AdxExcelEvents_SheetSelectionChange(ByVal sender As Object, ByVal sheet As Object, ByVal range As Object) Handles AdxExcelEvents.SheetSelectionChange
        ' DirectCast throws if the object is not a Range. Selecting A1:C4, for example, publishes
        ' 4 rows and 3 columns.
        Dim target As Microsoft.Office.Interop.Excel.Range = DirectCast(range, Microsoft.Office.Interop.Excel.Range)

        If _eventPublisher IsNot Nothing Then
            _eventPublisher.Publish(New SpreadsheetSelectionChangedEvent(target.Rows.Count, target.Columns.Count))
        End If
    End Sub

    Private Sub WorkbookBeforeClose(sender As Object, ByVal args As AddinExpress.MSO.ADXHostBeforeActionEventArgs) Handles AdxExcelEvents.WorkbookBeforeClose
        ' Count is 1 when the workbook closing is the last one open; only then is every process
        ' with the printing name killed, waited on and disposed.
        If Me.ExcelApp.Workbooks.Count = 1 Then
            Dim processes() As System.Diagnostics.Process = System.Diagnostics.Process.GetProcessesByName("Prilelia.Excelerator.Sage200.Printing")
            If processes.Length > 0 Then
                For Each Process As System.Diagnostics.Process In processes
                    Process.Kill()
                    Process.WaitForExit()
                    Process.Dispose()
                Next
            End If
        End If
    End Sub

    Private Sub AdxExcelEvents_WorkbookActivate(sender As Object, hostObj As Object) Handles AdxExcelEvents.WorkbookActivate
        ' Clears the cached menu list, publishes the new state and checks whether the active
        ' window caption has changed.
        _contextMenuList = Nothing
        SendStateChangedEvent()
        ResetPanes(hostObj.Application.ActiveWindow)
    End Sub

    Private Sub AdxExcelEvents_WindowActivate(sender As Object, hostObj As Object, window As Object) Handles AdxExcelEvents.WindowActivate
        _contextMenuList = Nothing
        SendStateChangedEvent()
        ResetPanes(hostObj.Application.ActiveWindow)
    End Sub

    Private Sub SendStateChangedEvent()
        ' TryCast gives Nothing when the active sheet is not a Worksheet, such as a chart sheet.
        Dim worksheet As Microsoft.Office.Interop.Excel.Worksheet = TryCast(Me.ExcelApp.ActiveWorkbook.ActiveSheet, Microsoft.Office.Interop.Excel.Worksheet)
        ' The Excel window handle is stored under OwnerHwnd in the product settings; OnError
        ' passes _productState to ExceleratorUI.SetCurrentOwnerHwnd for its dialog.
        Dim ownerHwnd = Me.ExcelApp.Hwnd
        If _productState IsNot Nothing Then
            _productState.Settings("OwnerHwnd") = ownerHwnd
        End If
        If _eventPublisher IsNot Nothing Then _eventPublisher.Publish(New SpreadsheetStateChangedEvent())
    End Sub

    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' The Finally block makes sure the base Dispose runs even if disposing the components
        ' throws.
        Try

            If disposing AndAlso Me.components IsNot Nothing Then
                Me.components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try

    End Sub

    Private Sub AdxExcelEvents_SheetBeforeRightClick(sender As Object, e As AddinExpress.MSO.ADXExcelSheetBeforeEventArgs) Handles AdxExcelEvents.SheetBeforeRightClick
        ' The provider is created on the first right-click and reused afterwards; each right-click
        ' passes it the loader, which is built first if needed.
        If Me._contextMenuProvider Is Nothing Then
            Me._contextMenuProvider = New ContextMenuProvider(Me.ExcelApp)
        End If
        Me._contextMenuProvider.ShowContextMenu(CreateExceleratorLoader)
    End Sub

    Public Sub Handle([event] As BrowseMarkerChangedEvent) Implements IHandleEvent(Of BrowseMarkerChangedEvent).Handle
        ' Publishing BrowseMarkerChangedEvent through the BrowseMarkerChangeHandler set in
        ' CommonContainerConfiguration leads here.
        _contextMenuList = Nothing
    End Sub

    Private Sub SharedAddinModule_OnError(ByVal e As AddinExpress.MSO.ADXErrorEventArgs) Handles Me.OnError
        Dim prileliaForm = New Prilelia.Wpf.ExceptionDialog()
        ' Only one level of AggregateException is removed: an AggregateException wrapping an
        ' InvalidOperationException shows the InvalidOperationException, and any other exception
        ' is shown as it is.
        Dim ex = e.ADXError.InnerException
        Dim ae = TryCast(ex, AggregateException)
        If ae IsNot Nothing AndAlso ae.InnerException IsNot Nothing Then ex = ae.InnerException
        prileliaForm.ViewModel = New Prilelia.Wpf.Models.ExceptionDialogViewModel(ex, "An unexpected error has occurred")
        ExceleratorUI.SetCurrentOwnerHwnd(prileliaForm, _productState)
        prileliaForm.ShowDialog()
        ' Marks the error as handled after the modal dialog closes, so Add-in Express does not run
        ' its own error handling.
        e.Handled = True
    End Sub

    Private Sub AddinModule_OnRibbonBeforeCreate(sender As Object, ribbonId As String) Handles Me.OnRibbonBeforeCreate
        ' Builds the container and loads the ribbon before Office creates it; failures are logged
        ' with each inner exception in the chain and then swallowed, so they do not reach Excel.
        Try
            Dim loader As ExceleratorLoader = CreateExceleratorLoader()
            loader.LoadRibbon()
        Catch ex As Exception
            logger.Error("Error loading addin", ex)
            Dim innerEx As Exception = ex.InnerException
            Do Until innerEx Is Nothing
                logger.Error("Inner exception", innerEx)
                innerEx = innerEx.InnerException
            Loop
        End Try
    End Sub

    ''' <summary>
    ''' Builds the container only while the ExceleratorLoader field is Nothing; later calls return
    ''' the cached loader.
    ''' </summary>
    Protected Function CreateExceleratorLoader() As ExceleratorLoader
        If ExceleratorLoader Is Nothing Then
            Dim asm = Assembly.Load("System.Diagnostics.DiagnosticSource, Version=4.0.5.0, Culture=neutral, PublicKeyToken=cc7b13ffcd2ddd51")
            If asm IsNot Nothing Then
                ' Reads the public static Logger field of DiagnosticSourceEventSource by
                ' reflection and disposes it, if it is IDisposable, before the container is built.
                Dim eventSourceLogger = asm.GetType("System.Diagnostics.DiagnosticSourceEventSource").InvokeMember("Logger", BindingFlags.Static Or BindingFlags.Public Or BindingFlags.GetField, Nothing, Nothing, Nothing)
                Dim disposableLogger As IDisposable : disposableLogger = TryCast(eventSourceLogger, IDisposable)
                If disposableLogger IsNot Nothing Then disposableLogger.Dispose()
            End If

            Dim module_ = CreateProductContainerObject()
            Dim containerBuilder = New ContainerBuilder
            containerBuilder.RegisterModule(module_)
            ' RegisterEventing sets up IEventPublisher so that a published event goes to every
            ' registered IHandleEvent for its type.
            containerBuilder.RegisterEventing()

            ' AsImplementedInterfaces registers this instance under each IHandleEvent interface it
            ' implements, so published events reach the Handle methods in this module.
            containerBuilder.RegisterInstance(Of AddinModule)(Me).AsImplementedInterfaces()
            containerBuilder.RegisterInstance(Of System.ComponentModel.IContainer)(Me.components).SingleInstance
            containerBuilder.RegisterInstance(Of ImageList)(Me.img32).SingleInstance

            ' PaneProvider and PluginsPath get one instance per lifetime scope, while KeyPaths
            ' gets one instance for the whole container.
            containerBuilder.RegisterType(Of PaneProvider).As(Of IPaneProvider).InstancePerLifetimeScope()

            containerBuilder.RegisterType(Of KeyPaths).As(Of IKeyPaths).SingleInstance()
            containerBuilder.RegisterType(Of Prilelia.Excelerator.PluginsPath).As(Of Prilelia.API.Types.Interfaces.IPluginsPath).InstancePerLifetimeScope()

            containerBuilder.RegisterInstance(Of AddinExpress.MSO.ADXAddinModule)(Me).SingleInstance()

            containerBuilder.Register(Of AddinExpress.MSO.ADXRibbonTab)(Function(context, parameters)
                                                                            Return CreateRibbon()
                                                                        End Function).SingleInstance()

            containerBuilder.Register(Of Microsoft.Office.Interop.Excel.Application)(Function(c, p)
                                                                                         Return Me.ExcelApp
                                                                                     End Function).SingleInstance()

            containerBuilder.Register(Of IHandleEvent(Of IClientUIEvent))(Function(c, p)
                                                                             ' The Excel version is passed as a function, so it
                                                                             ' is read when the broker uses it and not when the
                                                                             ' broker is created.
                                                                             Return New Prilelia.Excelerator.Shared.ExcelUIBroker(Function() Me.ExcelApp.Version, c.Resolve(Of IPaneProvider)(), c.Resolve(Of Prilelia.Excelerator.Types.Configuration.IExConfiguration)(), c.Resolve(Of IProductState)())
                                                                         End Function).SingleInstance()

            containerBuilder.RegisterType(Of Prilelia.Excelerator.ExceleratorFactoryBase.GlobalEventHandler)().As(Of IHandleEvent(Of Prilelia.Excelerator.Types.Events.IGlobalEvent))().As(Of Prilelia.Excelerator.ExceleratorFactoryBase.GlobalEventHandler)().InstancePerLifetimeScope()

            ' The container is configured before the fields are resolved; until the fields are
            ' set, _eventPublisher and _productState remain Nothing.
            Dim globalContainer As Autofac.IContainer = containerBuilder.Build
            CommonContainerConfiguration(globalContainer)

            If (module_ IsNot Nothing) Then

                Dim configuration = globalContainer.Resolve(Of Prilelia.Excelerator.Types.Configuration.IExConfiguration)()
                If configuration IsNot Nothing Then
                    Dim enableLogging = configuration.GetExceleratorSettings().EnableLogging
                End If
                ExceleratorLoader = globalContainer.Resolve(Of ExceleratorLoader)()
                _eventPublisher = globalContainer.Resolve(Of IEventPublisher)()
                _productState = globalContainer.Resolve(Of IProductState)()
            End If

        End If

        Return ExceleratorLoader
    End Function

    ''' <summary>
    ''' Copies the Excel application and the 32-pixel images into the resolved loader and ribbon
    ''' loader, and connects the ribbon loader to the browse marker handler and to objects created
    ''' by the assembly loader.
    ''' </summary>
    Protected Sub CommonContainerConfiguration(globalContainer As Autofac.IContainer)
        Dim loader = globalContainer.Resolve(Of ExceleratorLoader)
        Dim ribbonLoader = globalContainer.Resolve(Of ModuleRibbonLoader)
        loader.ExcelApp = Me.ExcelApp
        ribbonLoader.ImageList = Me.img32
        ' The designer tells of the workbook's browse marker, and a module's browse switches its
        ' fast entry off while it is open.
        ribbonLoader.BrowseMarkerChangeHandler = Sub(browseAdded) globalContainer.Resolve(Of IEventPublisher)().Publish(New BrowseMarkerChangedEvent(browseAdded))
        ' Every object the assembly loader creates after this point is passed to WireInExBase on
        ' the ribbon loader.
        AddHandler globalContainer.Resolve(Of IAssemblyLoader)().AfterCreateObject, AddressOf ribbonLoader.WireInExBase
    End Sub

    Public Sub Handle([event] As StopAllFastEntryEvent) Implements IHandleEvent(Of StopAllFastEntryEvent).Handle
        ' Stops fast entry through the loader, building the container first if it has not been
        ' built.
        CreateExceleratorLoader.StopAllFastEntry()
    End Sub

    Public Sub New()
        InitializeComponent()
        ' The assignment replaces any other protocol flags, so ServicePointManager connections in
        ' this AppDomain use TLS 1.2 only.
        System.Net.ServicePointManager.SecurityProtocol = System.Net.SecurityProtocolType.Tls12
    End Sub

    ''' <summary>
    ''' The first call only records the caption. After that, a change such as Book1 to Book2 raises
    ''' WindowActivate, while Book2 again does not.
    ''' </summary>
    Protected Sub ResetPanes(window As Microsoft.Office.Interop.Excel.Window)
        If Not _windowNameSet Then
            _currentWindow = window.Caption
            _windowNameSet = True
        End If
        If _currentWindow <> window.Caption Then
            _currentWindow = window.Caption
            RaiseEvent WindowActivate()
        End If
    End Sub

    ''' <summary>
    ''' Showing saves DisplayStatusBar, forces it on and writes the message with newlines turned
    ''' into spaces, so "A" NewLine "B" becomes "A B". Hiding restores the saved setting and blanks
    ''' the text. A COMException with code &amp;H800A03EC becomes an ExceleratorException about cell
    ''' editing, and any other COMException is ignored.
    ''' </summary>
    Public Sub Handle(progressEvent As ShowProgressEvent) Implements IHandleEvent(Of ShowProgressEvent).Handle
        If progressEvent.HideProgress Then
            Try
                ExcelApp.DisplayStatusBar = _statusBarDisplayed
                ExcelApp.StatusBar = ""
            Catch ex As System.Runtime.InteropServices.COMException
                If ex.ErrorCode = &H800A03EC Then
                    Throw New Prilelia.Excelerator.Types.Exceptions.ExceleratorException("Cannot access sheet whilst cell is being edited")
                End If
            End Try
        Else
            Try
                _statusBarDisplayed = ExcelApp.DisplayStatusBar
                ExcelApp.DisplayStatusBar = True
                If progressEvent.ProgressMessage IsNot Nothing Then
                    ExcelApp.StatusBar = progressEvent.ProgressMessage.Replace(System.Environment.NewLine, " ")
                End If
            Catch ex As System.Runtime.InteropServices.COMException
                If ex.ErrorCode = &H800A03EC Then
                    Throw New Prilelia.Excelerator.Types.Exceptions.ExceleratorException("Cannot access sheet whilst cell is being edited")
                End If
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Excel prompts are turned off while bulk processing runs and turned on again when it ends;
    ''' the user's earlier setting is not saved.
    ''' </summary>
    Public Sub Handle(bulkEvent As BulkSpreadsheetProcessingEvent) Implements IHandleEvent(Of BulkSpreadsheetProcessingEvent).Handle
        If bulkEvent.StartProcessing Then
            ExcelApp.DisplayAlerts = False
        Else
            ExcelApp.DisplayAlerts = True
        End If
    End Sub
End Class
