Imports Autofac
Imports Autofac.Core
Imports Autofac.Events
Imports Autofac.Extras.AggregateService
Imports Prilelia.API.Types.Core
Imports Prilelia.API.Types.Interfaces
Imports Prilelia.DTO.Base.Interfaces
Imports Prilelia.DTO.Base.Models
Imports Prilelia.Excelerator
Imports Prilelia.Excelerator.Core
Imports Prilelia.Excelerator.Excel
Imports Prilelia.Excelerator.Sage200.Browses.Order
Imports Prilelia.Excelerator.Sage200.Finance
Imports Prilelia.Excelerator.Sage200.Types.Interfaces
Imports Prilelia.Excelerator.Types.Events
Imports Prilelia.Excelerator.Types.Interfaces
Imports Prilelia.Excelerator.Types.MetaData
Imports Prilelia.Sage200.Finance.Server.Types.OrderProcessing.Header
Imports Prilelia.Sage200.Finance.Types.Browse
Imports Prilelia.Sage200.Server
Imports Prilelia.Sage200.Types
Imports Tests.Sage200Modules
Imports Excel = Microsoft.Office.Interop.Excel

Namespace SalesOrderClients

    ''' <summary>What the user answers and is shown: the add-in's UI broker would ask and show these.</summary>
    Public Class User
        Implements IHandleEvent(Of DisplayConfirmationEvent), IHandleEvent(Of AlertEvent), IHandleEvent(Of BusinessErrorEvent),
            IHandleEvent(Of AppExceptionEvent), IHandleEvent(Of BusinessErrorDTOEvent), IHandleEvent(Of ValidationResultsAlertEvent),
            IHandleEvent(Of BusinessWarningUIEvent)

        Public Answer As Boolean = True
        Public ReadOnly Alerts As New List(Of String)
        Public ReadOnly Errors As New List(Of String)
        ''' <summary>The faults the server gave back, each as "message id:row of the range".</summary>
        Public ReadOnly Faults As New List(Of String)

        Public Sub Handle(e As DisplayConfirmationEvent) Implements IHandleEvent(Of DisplayConfirmationEvent).Handle
            e.Result = Answer
        End Sub

        Public Sub Handle(e As AlertEvent) Implements IHandleEvent(Of AlertEvent).Handle
            Alerts.Add(e.Message)
        End Sub

        Public Sub Handle(e As BusinessErrorEvent) Implements IHandleEvent(Of BusinessErrorEvent).Handle
            Errors.Add(e.Message)
        End Sub

        Public Sub Handle(e As AppExceptionEvent) Implements IHandleEvent(Of AppExceptionEvent).Handle
            Errors.Add(e.Exception.ToString())
        End Sub

        Public Sub Handle(e As BusinessErrorDTOEvent) Implements IHandleEvent(Of BusinessErrorDTOEvent).Handle
            Faults.Add(e.ErrorMessageDto.MessageId & ":" & CStr(e.ErrorMessageDto.SourceId))
        End Sub

        Public Sub Handle(e As ValidationResultsAlertEvent) Implements IHandleEvent(Of ValidationResultsAlertEvent).Handle
            Faults.AddRange(e.validationResults.Select(Function(x) x.MessageId & ":" & CStr(x.SourceId)))
        End Sub

        ''' <summary>The warnings shown, each as "message id:row of the range"; the user carries on with the default option.</summary>
        Public ReadOnly Warnings As New List(Of String)

        Public Sub Handle(e As BusinessWarningUIEvent) Implements IHandleEvent(Of BusinessWarningUIEvent).Handle
            Dim warning = e.WarningArgs.WarningData
            Warnings.Add(warning.MessageId & ":" & CStr(warning.SourceId))
            warning.SelectedOption = warning.OptionList?.ElementAtOrDefault(warning.DefaultOption)
            warning.HasBeenHandled = True
            e.WarningArgs.ContinueSelected = True
        End Sub
    End Class

    Public Class Company
        Implements ICompanyNameProvider

        Public Function GetSelectedCompany() As String Implements ICompanyNameProvider.GetSelectedCompany
            Return "Prilelia Demo Ltd"
        End Function

        Public Function GetCurrentCompanyName() As String Implements ICompanyNameProvider.GetCurrentCompanyName
            Return "Prilelia Demo Ltd"
        End Function

        Public ReadOnly Property MenuSelectedCompany As Prilelia.API.Types.Models.CompanyDetailDTO Implements ICompanyNameProvider.MenuSelectedCompany
            Get
                Return Nothing
            End Get
        End Property
    End Class

    Public Class NoFileSave
        Implements IFileSaveProvider

        Public Function SaveToFile(fileSaveOptionsDTO As Prilelia.Excelerator.Types.Configuration.FileSaveOptionsDTO, reference As String) As Boolean Implements IFileSaveProvider.SaveToFile
            Return False
        End Function
    End Class

    ''' <summary>The pick lists are windows: none are attached.</summary>
    Public Class NoBrowseObjects
        Inherits AddBrowseObjectsBase

        Public Sub New(excelMetaDataCache As IExcelMetaDataCache)
            MyBase.New(excelMetaDataCache)
        End Sub

        Public Overrides Sub AddBrowseObjects(exMetaDataList As List(Of ExcelMetaDataField))
        End Sub
    End Class

    ''' <summary>
    ''' The download browse and the additional charges list are windows: the user picks the
    ''' document numbers a test gives, and the documents go to the sheet from row 1 as the order
    ''' browse writes them, fetched by the function the module's bindings hand the browse.
    ''' </summary>
    Public Class DocumentPicker
        Implements IOrder, IAdditionalChargesBrowse, IItemPrint

        Private ReadOnly _fetch As Func(Of OrderDataServiceArgs, IEnumerable(Of OrderDTO))
        Private ReadOnly _sheet As ISpreadsheetIOAPI
        Public ReadOnly Numbers As New List(Of String)

        Public Sub New(fetch As Func(Of OrderDataServiceArgs, IEnumerable(Of OrderDTO)), sheet As ISpreadsheetIOAPI)
            _fetch = fetch
            _sheet = sheet
        End Sub

        Public Function DisplayBrowse() As Boolean Implements IBrowseBase.DisplayBrowse
            Dim row = 1
            For Each document In _fetch(New OrderDataServiceArgs(Numbers, False))
                _sheet.PutDTOToSheet(document, row)
            Next
            Return True
        End Function

        ''' <summary>The item prints are built on the layout and item pickers, which are windows.</summary>
        Public Sub PrintItems() Implements IItemPrint.PrintItems
            Throw New NotSupportedException()
        End Sub

        Public Function BrowseData() As BrowseDataResult Implements IBrowseExcelerator.BrowseData
            Throw New NotSupportedException()
        End Function

        Public Property Caption As String Implements IBrowseExcelerator.Caption
        Public Property IsDownload As Boolean Implements IBrowseExcelerator.IsDownload
        Public ReadOnly Property NoDataFound As Boolean Implements IBrowseExcelerator.NoDataFound
        Public Property Index As Integer Implements IBrowse.Index
        Public Property CurrentRange As ExcelMetaDataField Implements IBrowse.CurrentRange
        Public Property OffsetInBrowseRange As Integer Implements IBrowse.OffsetInBrowseRange
        Public Property UseMultiSelection As Boolean Implements IBrowseBase.UseMultiSelection
        Public Property IsFastEntry As Boolean Implements IBrowseBase.IsFastEntry
        Public Property EnteredValue As String Implements IBrowseBase.EnteredValue
        Public Property DontFilterIfOneFound As Boolean Implements IBrowseBase.DontFilterIfOneFound
    End Class

    ''' <summary>
    ''' A sales order processing module's scope as the add-in and the module's factory in 035 join
    ''' it: the shell's eventing and cache, Excel with one workbook, the server bindings logged in to
    ''' the demo company, and the module's client classes as its bindings join them (less the pick
    ''' lists and print pickers, which are WPF windows that Mono cannot load). The licence check is
    ''' the one double.
    ''' </summary>
    Public NotInheritable Class OrderSheet
        Implements IDisposable

        Public ReadOnly Application As New Excel.Application()
        Public ReadOnly Sheet As Excel.Worksheet
        Public ReadOnly Container As IContainer
        Public ReadOnly User As New User()

        Public Sub New(serverBindings As IModule, clientBindings As Action(Of ContainerBuilder))
            Sheet = CType(Application.Workbooks.Add().ActiveSheet, Excel.Worksheet)
            Dim builder As New ContainerBuilder()
            builder.RegisterEventing()
            builder.Register(Function(c) New CacheManager()).SingleInstance().As(Of IHandleEvent(Of CompanyChangedEvent))().As(Of ICacheManager)()
            builder.RegisterInstance(New ModuleLicence()).As(Of ILicenceCheck)()
            builder.RegisterModule(serverBindings)
            builder.RegisterInstance(Application).As(Of Excel.Application)()
            builder.RegisterModule(New ExceleratorObjectBindings())
            builder.RegisterModule(New Prilelia.Excelerator.Excel.ObjectBindings())
            builder.RegisterType(Of ExcelSpreadsheetAPI)().As(Of ISpreadsheetAPI)()
            builder.RegisterInstance(User).AsImplementedInterfaces()
            builder.RegisterInstance(New Company()).As(Of ICompanyNameProvider)()
            builder.RegisterInstance(New NoFileSave()).As(Of IFileSaveProvider)()
            builder.RegisterType(Of NoBrowseObjects)().As(Of IAddExcelBrowseMetaData)()
            builder.RegisterAggregateService(Of IExceleratorServicesBaseParams)()
            builder.RegisterAggregateService(Of IS200ExceleratorBaseServiceAggregate)()
            builder.RegisterAggregateService(Of IOrderExceleratorServiceAggregate)()
            builder.RegisterInstance(Of OrderDetailsBrowse.Factory)(Function(order)
                                                                     Throw New NotSupportedException()
                                                                 End Function)
            clientBindings(builder)
            Container = builder.Build()
            Dim sage = Container.Resolve(Of ISageApplication)()
            sage.Connect()
            sage.SetActiveCompany("Prilelia Demo Ltd")
            ' The Excelerator product asks for its STPR product codes (035's Standard client
            ' bindings set this as they create the module's API).
            Dim licencing = TryCast(Container.Resolve(Of IBusinessAPI)(), ILicencingAPI)
            If licencing IsNot Nothing Then licencing.IsExcelerator = True
        End Sub

        Public Function [Module](Of T)() As T
            Return Container.Resolve(Of T)()
        End Function

        ''' <summary>
        ''' Names a range of the sheet as the range designer does ("Sheet1__Type.Property"); a text
        ''' range is formatted as text, as the designer formats the ranges of string fields.
        ''' </summary>
        Public Sub AddRange(rangeName As String, address As String, Optional text As Boolean = False)
            Application.ActiveWorkbook.Names.Add(Sheet.Name & "__" & rangeName, "=" & Sheet.Name & "!" & address)
            If text Then Sheet.Range(address).NumberFormat = "@"
        End Sub

        Public Sub [Set](address As String, value As Object)
            Sheet.Range(address).Value = value
        End Sub

        Public Function [Get](address As String) As Object
            Return Sheet.Range(address).Value
        End Function

        Public Shared Function Unique(prefix As String) As String
            Return prefix & Guid.NewGuid().ToString("N").Substring(0, 8).ToUpperInvariant()
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
            Container.Dispose()
        End Sub
    End Class

End Namespace
