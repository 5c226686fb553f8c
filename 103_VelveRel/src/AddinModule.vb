' Hosts an Excel add-in that builds one loader object from a Windsor container the first time it
' is needed, and caches it for the rest of the session. The module then routes its events through
' that loader: keyboard shortcut, right-click, sheet and workbook activation, ribbon and command
' bar creation, and the COM-callable invoke methods. Spreadsheet objects created by the
' container's assembly loader are passed back to WireInExBaseHandler, whose put-value and
' clear-range events switch the _checkFastEntry flag off and on. Failures while loading the
' command bar, ribbon or an external container are logged, not rethrown, and host errors go to a
' shared exception handler.
Imports AddinExpress.MSO
Imports Prilelia.Excelerator.Enterprise
Imports Castle.Windsor
Imports Prilelia.Excelerator.Core
Imports Prilelia.Excelerator.Shared
Imports Prilelia.Logging
Imports Prilelia.Excelerator.Exceptions
Imports Prilelia.Excelerator.Configuration
Imports Castle.MicroKernel.Registration
Imports Prilelia.Excelerator.ExcelInterface
Imports Prilelia.Excelerator.Forms
Imports Prilelia.Excelerator.Interfaces
Imports Prilelia.DTO.Base

<System.Runtime.InteropServices.GuidAttribute("74DA9021-B4D2-41CC-91BA-776C7433B4FF"), _
 System.Runtime.InteropServices.ProgId("Prilelia_Excelerator_Sage1000_Enterprise_SharedAddin.AddinModule")> _
Public Class AddinModule

#Region "Add-in Express automatic code"
    Private ReadOnly Property ThisAddinName As String = "Prilelia Sage 1000 Enterprise Addin"
    ''' <summary>
    ''' Appended to every control id and tag built below, so each one ends with this suffix.
    ''' </summary>
    Private ReadOnly Property TagPostFix As String = "PrileliaSage1000Enterprise"
    Protected WithEvents imgIcon As System.Windows.Forms.ImageList
    Protected WithEvents AdxExcelEvents As AddinExpress.MSO.ADXExcelAppEvents
    Protected WithEvents AdxCommandBarButton1 As AddinExpress.MSO.ADXCommandBarButton
    Protected WithEvents img32 As System.Windows.Forms.ImageList
    Protected WithEvents ExcelCommandBarContextMenu As AddinExpress.MSO.ADXContextMenu
    Protected WithEvents img16 As System.Windows.Forms.ImageList
    Protected WithEvents AdxKeyboardShortcut1 As AddinExpress.MSO.ADXKeyboardShortcut

#End Region

    ''' <summary>
    ''' Registered in the container as IKeyPaths; its Logger is re-pointed on every
    ''' CreateExceleratorLoader call so it follows any logger swap.
    ''' </summary>
    Protected _keyPaths As KeyPaths = New KeyPaths()
    ''' <summary>
    ''' May be replaced by a "DoNotLogging" log when the container's configuration has logging
    ''' disabled.
    ''' </summary>
    Protected _debugLogger As ILog = New Log("Debug")
    Protected _debugLogString As String
    ''' <summary>
    ''' False while a put-value or clear-range run is in progress, and True again when it ends; it
    ''' first becomes True when a spreadsheet object is wired in.
    ''' </summary>
    Protected _checkFastEntry As Boolean = False


    Protected Property _exceleratorStarted As Boolean = False
    Protected Property _contextMenuList As List(Of SubMenuItem)

    Protected IsFastEntry As Boolean

    ''' <summary>
    ''' Raised by ResetPanes when the active window caption changes; CommonContainerConfiguration
    ''' subscribes the loader's OnWindowsActivate to it.
    ''' </summary>
    Public Shadows Event WindowActivate()

    Private _contextMenuProvider As ContextMenuProvider
    ''' <summary>
    ''' Stays Nothing while no container can be created, so each later CreateExceleratorLoader call
    ''' tries again.
    ''' </summary>
    Protected _exceleratorLoader As ExceleratorLoader

    ''' <summary>
    ''' Caption of the last window seen by ResetPanes; _windowNameSet records whether the first
    ''' caption has been taken yet.
    ''' </summary>
    Private _currentWindow As String
    Private _windowNameSet As Boolean

    ''' <summary>
    ''' The CType fails with an InvalidCastException if the base class's current instance is not an
    ''' AddinModule.
    ''' </summary>
    Public Shared Shadows ReadOnly Property CurrentInstance As AddinModule
        Get
            Return CType(AddinExpress.MSO.ADXAddinModule.CurrentInstance, AddinModule)
        End Get
    End Property

    Public ReadOnly Property ExcelApp As Excel.Application
        Get
            Return CType(MyBase.HostApplication, Excel.Application)
        End Get
    End Property

    Public Function DebugLogger() As ILog
        If _debugLogger Is Nothing Then
            _debugLogger = New Log("Debug")
        End If
        Return _debugLogger
    End Function

    ''' <summary>
    ''' HandleShortcuts must be on for AdxKeyboardShortcut1 to raise Action. If
    ''' CreateExceleratorLoader returns Nothing, the LoadCommandBar call throws; that exception is
    ''' caught and logged like any other load error.
    ''' </summary>
    Private Sub SharedAddinModuleAddinInitialize(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.AddinInitialize
        MyBase.HandleShortcuts = True
        Try
            CreateExceleratorLoader.LoadCommandBar()
        Catch ex As Exception
            DebugLogger.Error("Error loading addin", ex)
        End Try
    End Sub

    Private Sub SharedAddinModule_AddinStartupComplete(sender As Object, e As EventArgs) Handles MyBase.AddinStartupComplete
        EnableDisableButtons(True)
    End Sub

    Private Sub EnableDisableButtons(value As Boolean)

    End Sub

    ''' <summary>
    ''' The ribbon id is a fixed prefix plus TagPostFix, so the tab's id stays the same between
    ''' sessions.
    ''' </summary>
    Protected Function CreateRibbon() As ADXRibbonTab
        Return New ADXRibbonTab(components) With {
            .Caption = "Caption",
            .Id = "adxRibbonTab_74f88dfc61d0433a9ea0e70601960b9" & TagPostFix,
            .Ribbons = CType(524288, AddinExpress.MSO.ADXRibbons)
        }
    End Function

    ''' <summary>
    ''' Command bar name and tag both end in TagPostFix; the bar is registered in the container only
    ''' when the container has none yet.
    ''' </summary>
    Protected Function CreateCommandBar() As ADXCommandBar
        Return New ADXCommandBar(components) With {
            .CommandBarName = "ExceleratorCommandBar" & TagPostFix,
            .CommandBarTag = "edfb91e5-547e-4b42-9441-ac78238e357" & TagPostFix,
            .Description = "Excelerator Command Bar",
            .SupportedApps = AddinExpress.MSO.ADXOfficeHostApp.ohaExcel,
            .UpdateCounter = 19
        }
    End Function


    Protected Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(Me.GetType())
        Me.imgIcon = New System.Windows.Forms.ImageList(components)
        Me.AdxExcelEvents = New AddinExpress.MSO.ADXExcelAppEvents(components)
        Me.AdxCommandBarButton1 = New AddinExpress.MSO.ADXCommandBarButton(Me.components)
        Me.AdxKeyboardShortcut1 = New AddinExpress.MSO.ADXKeyboardShortcut(Me.components)
        Me.img32 = New System.Windows.Forms.ImageList(components)
        Me.ExcelCommandBarContextMenu = New AddinExpress.MSO.ADXContextMenu(Me.components)
        Me.img16 = New System.Windows.Forms.ImageList(components)
        imgIcon.ImageStream = CType(resources.GetObject("imgIcon.ImageStream"), System.Windows.Forms.ImageListStreamer)
        imgIcon.TransparentColor = System.Drawing.Color.Transparent
        imgIcon.Images.SetKeyName(0, "Excel.png")
        imgIcon.Images.SetKeyName(1, "changecompany.png")
        imgIcon.Images.SetKeyName(2, "settings.png")
        imgIcon.Images.SetKeyName(3, "ClearAll.png")
        imgIcon.Images.SetKeyName(4, "Validate.ico")
        imgIcon.Images.SetKeyName(5, "download.png")
        imgIcon.Images.SetKeyName(6, "post.png")
        imgIcon.Images.SetKeyName(7, "history_32.png")
        imgIcon.Images.SetKeyName(8, "APPS Info.ico")
        imgIcon.Images.SetKeyName(9, "Connections-64.png")
        imgIcon.Images.SetKeyName(10, "tools2.png")
        imgIcon.Images.SetKeyName(11, "CopyPW.jpg")
        imgIcon.Images.SetKeyName(12, "1302085014_Rename.png")
        imgIcon.Images.SetKeyName(13, "options-icon.png")
        imgIcon.Images.SetKeyName(14, "start.jpg")
        imgIcon.Images.SetKeyName(15, "login.png")
        imgIcon.Images.SetKeyName(16, "logout.png")
        imgIcon.Images.SetKeyName(17, "Delete.png")
        Me.AdxCommandBarButton1.ControlTag = "7133e051-42ce-4640-b358-600947c23de3" & TagPostFix
        Me.AdxCommandBarButton1.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.AdxKeyboardShortcut1.ShortcutText = "Ctrl+F2"
        Me.AdxKeyboardShortcut1.SupportedApps = AddinExpress.MSO.ADXOfficeHostApp.ohaExcel
        img32.ImageStream = CType(resources.GetObject("img32.ImageStream"), System.Windows.Forms.ImageListStreamer)
        img32.TransparentColor = System.Drawing.Color.Transparent
        img32.Images.SetKeyName(0, "Excel.png")
        img32.Images.SetKeyName(1, "Company.png")
        img32.Images.SetKeyName(2, "Settings.png")
        img32.Images.SetKeyName(3, "Clear16.png")
        img32.Images.SetKeyName(4, "Validate.png")
        img32.Images.SetKeyName(5, "Download.png")
        img32.Images.SetKeyName(6, "SaveToSage.png")
        img32.Images.SetKeyName(7, "History.png")
        img32.Images.SetKeyName(8, "Info.png")
        img32.Images.SetKeyName(9, "Connections.png")
        img32.Images.SetKeyName(10, "Tools.png")
        img32.Images.SetKeyName(11, "Copy.png")
        img32.Images.SetKeyName(12, "Rename.png")
        img32.Images.SetKeyName(13, "Options.png")
        img32.Images.SetKeyName(14, "Start.png")
        img32.Images.SetKeyName(15, "Login.png")
        img32.Images.SetKeyName(16, "Logout.png")
        img32.Images.SetKeyName(17, "Delete.png")
        img32.Images.SetKeyName(18, "Design.png")
        img32.Images.SetKeyName(19, "Licence.png")
        img32.Images.SetKeyName(20, "Calculator.png")
        img32.Images.SetKeyName(21, "Stop.png")
        img32.Images.SetKeyName(22, "SaveToFile.png")
        img32.Images.SetKeyName(23, "VAT.png")
        img32.Images.SetKeyName(24, "Help.png")
        Me.ExcelCommandBarContextMenu.CommandBarName = "Cell"
        Me.ExcelCommandBarContextMenu.CommandBarTag = "aacab475-dd02-4396-97cc-ea71ce89ddf1" & TagPostFix
        Me.ExcelCommandBarContextMenu.SupportedApp = AddinExpress.MSO.ADXOfficeHostApp.ohaExcel
        Me.ExcelCommandBarContextMenu.SupportedApps = AddinExpress.MSO.ADXOfficeHostApp.ohaExcel
        Me.ExcelCommandBarContextMenu.Temporary = True
        Me.ExcelCommandBarContextMenu.UpdateCounter = 5
        img16.ImageStream = CType(resources.GetObject("img16.ImageStream"), System.Windows.Forms.ImageListStreamer)
        img16.TransparentColor = System.Drawing.Color.Transparent
        img16.Images.SetKeyName(0, "Excel.png")
        img16.Images.SetKeyName(1, "Company.png")
        img16.Images.SetKeyName(2, "Settings.png")
        img16.Images.SetKeyName(3, "Clear16.png")
        img16.Images.SetKeyName(4, "Validate.png")
        img16.Images.SetKeyName(5, "Download.png")
        img16.Images.SetKeyName(6, "SaveToSage.png")
        img16.Images.SetKeyName(7, "History.png")
        img16.Images.SetKeyName(8, "Info.png")
        img16.Images.SetKeyName(9, "Connections.png")
        img16.Images.SetKeyName(10, "Tools.png")
        img16.Images.SetKeyName(11, "Copy.png")
        img16.Images.SetKeyName(12, "Rename.png")
        img16.Images.SetKeyName(13, "Options.png")
        img16.Images.SetKeyName(14, "Start.png")
        img16.Images.SetKeyName(15, "Login.png")
        img16.Images.SetKeyName(16, "Logout.png")
        img16.Images.SetKeyName(17, "Delete.png")
        img16.Images.SetKeyName(18, "Design.png")
        img16.Images.SetKeyName(19, "Licence.png")
        img16.Images.SetKeyName(20, "Calculator.png")
        img16.Images.SetKeyName(21, "Stop.png")
        img16.Images.SetKeyName(22, "SaveToFile.png")
        img16.Images.SetKeyName(23, "VAT.png")
        img16.Images.SetKeyName(24, "Help.png")
        Me.AddinName = ThisAddinName
        Me.RegisterForAllUsers = True
        Me.SupportedApps = AddinExpress.MSO.ADXOfficeHostApp.ohaExcel
    End Sub

    ''' <summary>
    ''' Only the caption and method name are forwarded, to the loader's RunModuleButton.
    ''' </summary>
    Public Sub InvokeMenuOption(containerAssembly As String, moduleCaption As String, methodName As String)
        CreateExceleratorLoader().RunModuleButton(moduleCaption, methodName)
    End Sub

    ''' <summary>
    ''' ret starts as False and is checked after RunAssemblyTypesMethod; if it is still False, the
    ''' call throws instead of returning the method's value.
    ''' </summary>
    Public Function InvokeExceleratorMethod(ByVal factoryAssemblyType As String, ByVal methodName As String, ByVal ParamArray args As Object()) As Object
        Dim ret As Boolean
        Dim retValue = CreateExceleratorLoader().RunAssemblyTypesMethod(factoryAssemblyType, methodName, ret, args)
        If ret Then
            Return retValue
        Else
            Throw New ExceleratorException(String.Format("Assembly type {0} not found", factoryAssemblyType))
        End If
    End Function

    ''' <summary>
    ''' Converts the method's List(Of ErrorMessageDTO) into a VB Collection of COMErrorMessage for
    ''' COM callers. An empty list gives an empty collection, and any other return type throws.
    ''' </summary>
    Public Function InvokeValidationMethod(ByVal factoryAssemblyType As String, ByVal methodName As String, ByVal ParamArray args As Object()) As Collection
        Dim ret As Boolean
        Dim retValue = CreateExceleratorLoader().RunAssemblyTypesMethod(factoryAssemblyType, methodName, ret, args)
        Dim col = New Collection
        If ret Then
            Dim validationResult = TryCast(retValue, List(Of ErrorMessageDTO))
            If validationResult Is Nothing Then
                Throw New ExceleratorException(String.Format("Method {0} does not return a validation list", methodName))
            End If

            validationResult.ForEach(Sub(x)
                                         col.Add(New COMErrorMessage With {.MessageID = x.MessageId, .Description = x.Description})
                                     End Sub)
            Return col
        Else
            Throw New ExceleratorException(String.Format("Assembly type {0} not found", factoryAssemblyType))
        End If
    End Function
    ''' <summary>
    ''' Same as InvokeValidationMethod, but reads the ErrorList of a returned MainBusinessDTO. A
    ''' result that is not that type throws before ErrorList is touched.
    ''' </summary>
    Public Function InvokeSaveMethod(ByVal factoryAssemblyType As String, ByVal methodName As String, ByVal ParamArray args As Object()) As Collection
        Dim ret As Boolean
        Dim retValue = CreateExceleratorLoader().RunAssemblyTypesMethod(factoryAssemblyType, methodName, ret, args)
        Dim col = New Collection
        If ret Then
            Dim saveResult = TryCast(retValue, MainBusinessDTO)
            If saveResult Is Nothing Then
                Throw New ExceleratorException(String.Format("Method {0} does not return a save result", methodName))
            End If

            saveResult.ErrorList.ForEach(Sub(x)
                                             col.Add(New COMErrorMessage With {.MessageID = x.MessageId, .Description = x.Description})
                                         End Sub)
            Return col
        Else
            Throw New ExceleratorException(String.Format("Assembly type {0} not found", factoryAssemblyType))
        End If
    End Function

    ''' <summary>
    ''' Ctrl+F2 asks the loader to open a browse for the current cell; Item1 of the returned tuple
    ''' being False means no browse applied, and an error message is shown.
    ''' </summary>
    Private Sub AdxKeyboardShortcut1_Action(sender As Object) Handles AdxKeyboardShortcut1.Action
        If Not CreateExceleratorLoader.InvokeBrowse.Item1 Then
            AppErrorHandler("No browse available for this cell")
        End If
    End Sub

    Protected Sub AppErrorHandler(message As String)
        Dim err As ErrorMessageDisplay = New ErrorMessageDisplay
        err.Display(message)
    End Sub

    ''' <summary>
    ''' Every sheet switch resets the loader's modules; nothing else is done here.
    ''' </summary>
    Private Sub AdxExcelEvents_SheetActivate(ByVal sender As Object, ByVal hostObj As Object) Handles AdxExcelEvents.SheetActivate
        ResetAllProducts()

    End Sub

    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing Then
                If components IsNot Nothing Then components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    ''' <summary>
    ''' The provider is created once for the current Excel application and reused on later
    ''' right-clicks; the loader is fetched fresh each time and may be Nothing.
    ''' </summary>
    Private Sub AdxExcelEvents_SheetBeforeRightClick(sender As Object, e As ADXExcelSheetBeforeEventArgs) Handles AdxExcelEvents.SheetBeforeRightClick
        If _contextMenuProvider Is Nothing Then
            _contextMenuProvider = New ContextMenuProvider(ExcelApp)
        End If
        _contextMenuProvider.ShowContextMenu(CreateExceleratorLoader())
    End Sub

    ''' <summary>
    ''' Clears the cached context menu list, resets modules, then checks whether the active window
    ''' changed, in that order.
    ''' </summary>
    Private Sub AdxExcelEvents_WorkbookActivate(ByVal sender As Object, ByVal hostObj As Object) _
                                                                                                                    Handles AdxExcelEvents.WorkbookActivate
        _contextMenuList = Nothing
        ResetAllProducts()
        ResetPanes(CType(hostObj.Application.ActiveWindow, Excel.Window))
    End Sub

    ''' <summary>
    ''' Marks the error handled after passing the inner exception to the shared handler.
    ''' </summary>
    Private Sub SharedAddinModule_OnError(ByVal e As AddinExpress.MSO.ADXErrorEventArgs) Handles MyBase.OnError
        Prilelia.Excelerator.ExceptionHandler.HandleException(e.ADXError.InnerException)
        e.Handled = True
    End Sub


    ''' <summary>
    ''' The application is assigned to the SpreadsheetAPI, but only when the API has none yet. An
    ''' application already set on the object is left alone.
    ''' </summary>
    Protected Sub WireInExBaseHandler(exBase As ExceleratorBase)
        If CType(exBase.SpreadsheetAPI, Prilelia.Excelerator.Excel.ExcelSpreadsheetAPI).CurrentApplication Is Nothing Then
            CType(exBase.SpreadsheetAPI, Prilelia.Excelerator.Excel.ExcelSpreadsheetAPI).CurrentApplication = ExcelApp
        End If

        ' Turning the flag on here means fast-entry checks are active from the first wired object
        ' until a put-value or clear-range begins.
        _checkFastEntry = True
        _exceleratorStarted = True

        ' Start events pause fast-entry checking while the object writes or clears cells, and end
        ' events resume it.
        AddHandler exBase.SpreadsheetIO.OnStartingPutValue, AddressOf OnStartingPutValueHandler
        AddHandler exBase.SpreadsheetIO.OnEndedPutValue, AddressOf OnEndedPutValueHandler
        AddHandler exBase.SpreadsheetIO.OnStartingClearRange, AddressOf OnStartingClearRangeHandler
        AddHandler exBase.SpreadsheetIO.OnEndedClearRange, AddressOf OnEndedClearRangeHandler

    End Sub

    ''' <summary>
    ''' Any browse marker change, added or removed, discards the cached context menu list.
    ''' </summary>
    Protected Sub BrowseMarkerChangeHandler(browseAdded As Boolean)
        _contextMenuList = Nothing

    End Sub

    Protected Sub OnStartingPutValueHandler()
        _checkFastEntry = False
    End Sub

    Private Sub OnEndedPutValueHandler()
        _checkFastEntry = True
    End Sub

    Protected Sub OnStartingClearRangeHandler()
        _checkFastEntry = False
    End Sub

    Protected Sub OnEndedClearRangeHandler()
        _checkFastEntry = True
    End Sub


    ''' <summary>
    ''' Logs the outer exception and then each inner exception down the chain, so a reflection or
    ''' container failure keeps its root cause in the log.
    ''' </summary>
    Private Sub AddinModule_OnRibbonBeforeCreate(sender As Object, ribbonId As String) Handles Me.OnRibbonBeforeCreate
        Try
            CreateExceleratorLoader.LoadRibbon()
        Catch ex As Exception
            DebugLogger.Error("Error loading addin", ex)
            Dim innerEx As Exception = ex.InnerException
            Do While innerEx IsNot Nothing
                DebugLogger.Error("Inner exception", innerEx)
                innerEx = innerEx.InnerException
            Loop
        End Try


    End Sub

    ''' <summary>
    ''' Loads the assembly by name and calls a static, parameterless GetContainer on a type in it.
    ''' With a blank assemblyType and assemblyName "A.B", the type looked up is
    ''' "A.B.ContainerProvider". A type that is not found leaves containerType Nothing; the
    ''' resulting exception is caught, logged with its inner chain, and Nothing is returned.
    ''' </summary>
    Private Function GetExternalContainer(assemblyName As String, assemblyType As String) As IWindsorContainer
        Try
            Dim asm = Reflection.Assembly.Load(assemblyName)
            Dim containerType As Type
            containerType = If(String.IsNullOrWhiteSpace(assemblyType), asm.GetType(assemblyName & ".ContainerProvider"), asm.GetType(assemblyType))
            Dim m = containerType.GetMethod("GetContainer")
            Return CType(m.Invoke(Nothing, Nothing), IWindsorContainer)
        Catch ex As Exception
            DebugLogger.Error("Error getting container from:" & assemblyName & ":" & ex.Message, ex)
            Dim innerEx As Exception = ex.InnerException
            Do While innerEx IsNot Nothing
                DebugLogger.Error("Inner exception", innerEx)
                innerEx = innerEx.InnerException
            Loop
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Builds the loader on first call only. It resolves the configuration from the product
    ''' container, adds this module's command bar, ribbon and shared services once, then resolves
    ''' ExceleratorLoader and caches it. Returns Nothing if no container was produced.
    ''' </summary>
    Protected Function CreateExceleratorLoader() As ExceleratorLoader
        _keyPaths.Logger = DebugLogger()
        If _exceleratorLoader Is Nothing Then
            Dim container = CreateProductContainerObject()
            If container IsNot Nothing Then
                Dim config = container.Resolve(Of IExConfiguration)()

                ' With logging disabled, both the module's logger and the key paths' logger are
                ' switched to the non-logging log before anything else is registered.
                If config IsNot Nothing AndAlso config.GetExceleratorSettings().EnableLogging = False Then
                    _debugLogger = New Log("DoNotLogging")
                    _keyPaths.Logger = DebugLogger()
                End If

                ' The command bar acts as a marker that this container is already configured;
                ' registering the same components again on one Windsor container would fail.
                If Not container.Kernel.HasComponent(GetType(ADXCommandBar)) Then
                    container.Register(Component.For(Of ADXCommandBar)().Instance(CreateCommandBar()))
                    container.Register(Component.For(Of ADXRibbonTab)().Instance(CreateRibbon()))
                    CommonContainerConfiguration(container)
                End If

                _exceleratorLoader = container.Resolve(Of ExceleratorLoader)()
            End If
        End If

        Return _exceleratorLoader
    End Function


    ''' <summary>
    ''' Registers this module's components, image lists, key paths, logger and the module itself. It
    ''' then wires the resolved loader, ribbon loader and assembly loader to each other and to this
    ''' module's handlers.
    ''' </summary>
    Protected Sub CommonContainerConfiguration(windsorContainer As IWindsorContainer)
        With windsorContainer
            .Register(Component.For(Of System.ComponentModel.IContainer)().Instance(components))
            ' The two image lists share one service type, so they are registered under names and
            ' resolved by those names further down.
            .Register(Component.For(Of ImageList).Instance(img32).Named("RibbonImageList"))
            .Register(Component.For(Of ImageList).Instance(img16).Named("CommandBarImageList"))
            .Register(Component.For(Of IPaneProvider).ImplementedBy(Of PaneProvider).LifeStyle.Singleton)
            .Register(Component.For(Of IKeyPaths).Instance(_keyPaths))
            .Register(Component.For(Of Prilelia.API.Types.Interfaces.IPluginsPath)().ImplementedBy(Of PluginsPath)())
            .Register(Component.For(Of AddinModule)().Instance(Me))

            .Register(Component.For(Of ILog)().Instance(DebugLogger()))

            Dim assemblyLoader = CType(windsorContainer.Resolve(Of IAssemblyLoader)(), AssemblyLoader)
            Dim [shared] = windsorContainer.Resolve(Of ExceleratorLoader)()
            Dim moduleRibbon = windsorContainer.Resolve(Of ModuleRibbonLoader)()

            [shared].ExcelApp = ExcelApp
            [shared].SpreadsheetAPI = windsorContainer.Resolve(Of ISpreadsheetAPI)()
            ' The Excel application is set directly here, whereas WireInExBaseHandler only fills
            ' it in when it is still empty.
            CType([shared].SpreadsheetAPI, ExcelSpreadsheetAPI).CurrentApplication = ExcelApp

            Dim dao = windsorContainer.Resolve(Of IAssemblyDefinitionsDAO)()
            Dim loader = windsorContainer.Resolve(Of IAssemblyLoader)()

            ' Each RemoveHandler before its AddHandler keeps exactly one subscription per handler
            ' if the same objects are configured more than once.
            RemoveHandler loader.AfterCreateObject, AddressOf moduleRibbon.WireInExBase
            AddHandler loader.AfterCreateObject, AddressOf moduleRibbon.WireInExBase

            RemoveHandler loader.AfterCreateObject, AddressOf WireInExBaseHandler
            AddHandler loader.AfterCreateObject, AddressOf WireInExBaseHandler

            moduleRibbon.CommandBarImageList = windsorContainer.Resolve(Of ImageList)("CommandBarImageList")
            moduleRibbon.ImageList = windsorContainer.Resolve(Of ImageList)("RibbonImageList")

            RemoveHandler moduleRibbon.DisableRibbonButtons, AddressOf [shared].DisableRibbonButtons
            AddHandler moduleRibbon.DisableRibbonButtons, AddressOf [shared].DisableRibbonButtons
            RemoveHandler moduleRibbon.StopAllFastEntry, AddressOf StopAllFastEntry
            AddHandler moduleRibbon.StopAllFastEntry, AddressOf StopAllFastEntry

            ' A delegate, not an event, so assignment replaces any previous handler.
            moduleRibbon.BrowseMarkerChangeHandler = AddressOf BrowseMarkerChangeHandler

            RemoveHandler WindowActivate, AddressOf [shared].OnWindowsActivate
            AddHandler WindowActivate, AddressOf [shared].OnWindowsActivate

        End With
    End Sub

    Private Sub StopAllFastEntry()
        CreateExceleratorLoader().StopAllFastEntry()
    End Sub

    ''' <summary>
    ''' InitializeComponent creates the components container and image lists that
    ''' CommonContainerConfiguration later registers.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' The first call only records the caption, without raising WindowActivate. After that the
    ''' event fires only on a change: "Book1" then "Book2" raises once, and "Book2" again raises
    ''' nothing.
    ''' </summary>
    Protected Sub ResetPanes(window As Excel.Window)
        If Not _windowNameSet Then
            _currentWindow = CStr(window.Caption)
            _windowNameSet = True
        End If

        If _currentWindow <> window.Caption Then
            _currentWindow = CStr(window.Caption)
            RaiseEvent WindowActivate()
        End If
    End Sub

    ''' <summary>
    ''' Guards against a Nothing loader so activation events do nothing while no container is
    ''' available.
    ''' </summary>
    Protected Sub ResetAllProducts()
        Dim loader = CreateExceleratorLoader()
        If loader IsNot Nothing Then loader.ResetModules()
    End Sub


End Class
