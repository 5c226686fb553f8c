Imports System.IO
Imports Autofac
Imports Autofac.Events
Imports Autofac.Extras.AggregateService
Imports Prilelia.API.Types.Interfaces
Imports Prilelia.Excelerator.Core
Imports Prilelia.Excelerator.Configuration
Imports Prilelia.Excelerator.Types.Configuration
Imports Prilelia.Excelerator.Types.Interfaces
Imports Prilelia.DTO.Base.Core

Namespace Global.Prilelia.Excelerator.IxleVo

    ''' <summary>
    ''' The module base the IxleVo modules are written for: made by their object definitions with
    ''' the module's API, on 002's ExceleratorBase, whose services come from the module's scope
    ''' (ModuleScope). There the sheet's layout is the module's ExcelMetaDataSource with the API's
    ''' MetaDataSource, the options are the module's GetOptions and the sheet is read by the
    ''' module's LoadSheet.
    ''' </summary>
    Public MustInherit Class ExceleratorBase
        Inherits Core.ExceleratorBase

        ''' <summary>
        ''' The scope of the module being made (Excel, the sheet services, the event handlers),
        ''' begun by the module factory on the add-in's scope before it makes the module.
        ''' </summary>
        Public Shared Property ModuleScope As ILifetimeScope

        Public Property ExcelMetaDataSource As IExcelMetaDataSource

        Public Property MetaDataSource As IMetaDataSource

        Public Property ForcePreviousRanges As Boolean

        Public Sub New(api As IBusinessAPI)
            MyBase.New(ModuleAggregate(api))
            ModuleScope.Resolve(Of ModuleSources)().Excelerator = Me
        End Sub

        Private Shared Function ModuleAggregate(api As IBusinessAPI) As IExceleratorBaseServiceAggregate
            ModuleScope.Resolve(Of ModuleSources)().BusinessAPI = api
            Return ModuleScope.Resolve(Of IExceleratorBaseServiceAggregate)()
        End Function

        ''' <summary>Begins the scope of a module on the add-in's scope.</summary>
        Public Shared Function BeginModuleScope(parentScope As ILifetimeScope) As ILifetimeScope
            ModuleScope = parentScope.BeginLifetimeScope(
                Sub(b As ContainerBuilder)
                    b.RegisterModule(New ExceleratorObjectBindings())
                    b.RegisterModule(New Prilelia.Excelerator.Excel.ObjectBindings())
                    b.Register(Of IEventPublisher)(Function(c, p) New EventPublisher(c.Resolve(Of ILifetimeScope)())).InstancePerLifetimeScope()
                    b.RegisterType(Of ModuleSources)().AsSelf().As(Of IExcelMetaDataSource, IMetaDataSource)().As(Of ICompanyNameProvider)().SingleInstance()
                    b.RegisterType(Of ModuleBrowses)().As(Of IAddExcelBrowseMetaData)().SingleInstance()
                    b.Register(Function(c) c.Resolve(Of ModuleSources)().BusinessAPI).As(Of IBusinessAPI)()
                    b.RegisterType(Of ModuleOptions)().As(Of IOptionsConfigurationService)().SingleInstance()
                    b.RegisterType(Of ModuleServices)().As(Of ExceleratorServicesBase)().SingleInstance()
                    b.RegisterType(Of Prilelia.Excelerator.Excel.ExcelSpreadsheetAPI)().As(Of ISpreadsheetAPI)().SingleInstance()
                    b.RegisterType(Of ModuleFileSave)().As(Of IFileSaveProvider)()
                    b.RegisterAggregateService(Of IExceleratorServicesBaseParams)()
                    b.RegisterAggregateService(Of IExceleratorBaseServiceAggregate)()
                End Sub)
            parentScope.Resolve(Of ExceleratorFactoryBase.GlobalEventHandler)().AddChildPublisher(ModuleScope.Resolve(Of IEventPublisher)())
            Return ModuleScope
        End Function

        ''' <summary>The look-ups' services on the module's sheet (the module's objects name it BrowseParams).</summary>
        Public Shared Function CreateBrowseParams() As Types.Browse.IBrowseExceleratorBaseParams
            Return New UI.BrowseCore.BrowseExceleratorBaseParams(New BrowseSettingsService(), ModuleScope.Resolve(Of SpreadsheetIOAPI)(),
                                                                  ModuleScope.Resolve(Of IReadonlyRangeGroupStatusCache)(), ModuleScope.Resolve(Of IEventPublisher)())
        End Function

        Private _optionsConfigurationProvider As Object

        ''' <summary>The module's options; the Enterprise loader puts its provider here, with the server's options.</summary>
        Public Property OptionsConfigurationProvider As Object
            Get
                Return If(_optionsConfigurationProvider, OptionsConfigurationService)
            End Get
            Set(value As Object)
                _optionsConfigurationProvider = value
            End Set
        End Property

        Protected ReadOnly Property RangeGroupStatus As Types.Ranges.RangeGroupStatusDTO
            Get
                Return RangeGroupStatusCache.GetData()
            End Get
        End Property

        Public Overridable ReadOnly Property KeyRangeName As String

        Protected Overridable Function LoadSheet() As IMainBusinessObject
            Return Nothing
        End Function

        Private Function LoadSheetForServices() As IMainBusinessObject
            BusinessDTO = LoadSheet()
            Return BusinessDTO
        End Function

        Protected Overridable Sub AddExcelMetaData(apiMetadata As API.Types.MetaData.MetaDataDefinition)
        End Sub

        Public Overridable Function GetOptions() As List(Of ApplicationElement)
            Return New List(Of ApplicationElement)
        End Function

        Public Overridable Sub DefineRanges()
            DefineRanges(ForcePreviousRanges OrElse (SupportPreviousRanges AndAlso OptionsConfigurationProvider.GetBooleanValue("UseOldRangeFormat")), False)
        End Sub

        ''' <summary>
        ''' The layout is read again from the sources and the sheet's ranges are measured against
        ''' it (their group sizes, which the sheet is read by); the previous range names are the
        ''' option "UseOldRangeFormat" that the metadata loader reads.
        ''' </summary>
        Public Sub DefineRanges(usePreviousRanges As Boolean, useV1Ranges As Boolean)
            BeforeLoadMetaData()
            ExcelMetaDataCache.ClearCache()
            RangeGroupStatusCache.ResetRangeStatus()
            RangeStatusValidator.ValidateRanges()
        End Sub

        ''' <summary>Runs before the layout is read again, where a module sizes its metadata.</summary>
        Protected Overridable Sub BeforeLoadMetaData()
        End Sub

        Protected Overrides Sub UpdateSheetAfterSave(batchDTO As IMainBusinessObject)
        End Sub

        ''' <summary>
        ''' The company entered on the sheet: the first row of the range browsed as "sage_company"
        ''' (the module's company range); blank where the sheet has none.
        ''' </summary>
        Public Overrides Sub GetEnteredCompany(ByRef company As String)
            Dim field = ExcelMetaDataCache.GetData().FirstOrDefault(Function(f) f.ExcelData IsNot Nothing AndAlso f.ExcelData.BrowseColumn = "sage_company")
            company = If(field IsNot Nothing AndAlso RangeGroupStatusCache.GetData().PropertyExists(field.PropertyName), CStr(SpreadsheetIOAPI.GetValue(1, field)), "")
        End Sub

        ''' <summary>The sheet read for 002's services: the module's LoadSheet.</summary>
        Private Class ModuleServices
            Inherits ExceleratorServicesBase
            Private ReadOnly _sources As ModuleSources
            Public Sub New(params As IExceleratorServicesBaseParams, sources As ModuleSources)
                MyBase.New(params)
                _sources = sources
            End Sub
            Protected Overrides Function InternalLoadSheet() As DTO.Base.MainBusinessDTO
                Return _sources.Excelerator.LoadSheetForServices()
            End Function
        End Class

        ''' <summary>The module's API, layout and sheet company, for the scope's services.</summary>
        Private Class ModuleSources
            Implements IExcelMetaDataSource, IMetaDataSource, ICompanyNameProvider
            Friend Excelerator As ExceleratorBase
            Friend BusinessAPI As IBusinessAPI
            Private Function GetExcelMetaData() As Types.MetaData.ExcelBasicMetaData Implements IExcelMetaDataSource.GetMetaData
                Return Excelerator.ExcelMetaDataSource.GetMetaData()
            End Function
            Private Function GetAPIMetaData() As API.Types.MetaData.MetaDataDefinition Implements IMetaDataSource.GetMetaData
                Return Excelerator.MetaDataSource.GetMetaData()
            End Function
            ''' <summary>The company entered on the sheet (its sage_company range).</summary>
            Private Function GetSelectedCompany() As String Implements ICompanyNameProvider.GetSelectedCompany, ICompanyNameProvider.GetCurrentCompanyName
                Dim company As String = ""
                Excelerator.GetEnteredCompany(company)
                Return company
            End Function
            Private ReadOnly Property MenuSelectedCompany As API.Types.Models.CompanyDetailDTO Implements ICompanyNameProvider.MenuSelectedCompany
        End Class

        ''' <summary>
        ''' A cell's look-up: the browse (or browse function) that the module's layout sets on the
        ''' cell's range, which the sheet's metadata keeps (002's selection).
        ''' </summary>
        Private Class ModuleBrowses
            Inherits AddBrowseObjectsBase
            Public Sub New(excelMetaDataCache As IExcelMetaDataCache)
                MyBase.New(excelMetaDataCache)
            End Sub
            ''' <summary>Nothing to add: the module's layout sets the browses on its fields, and the sheet's metadata copies them.</summary>
            Public Overrides Sub AddBrowseObjects(exMetaDataList As List(Of Types.MetaData.ExcelMetaDataField))
            End Sub
        End Class

        ''' <summary>The module's options (its GetOptions), kept under the module's name.</summary>
        Private Class ModuleOptions
            Inherits OptionsConfigServiceBase
            Private ReadOnly _sources As ModuleSources
            Public Sub New(sources As ModuleSources)
                _sources = sources
            End Sub
            Protected Overrides ReadOnly Property ApplicationName As String
                Get
                    Return _sources.Excelerator.GetType().Name
                End Get
            End Property
            Protected Overrides Function OptionDefinitions() As Types.Configuration.OptionDefinitionList
                Dim list = MyBase.OptionDefinitions()
                For Each o In _sources.Excelerator.GetOptions()
                    list.Add(New Types.Configuration.OptionDefinitionDTO(o.Key, o.Description, o.ValueType, o.Scope) With {.DefaultValue = o.KeyValue})
                Next
                Return list
            End Function
        End Class

        ''' <summary>
        ''' Saves a copy of the sheet after a posting as the save-to-file options say: into
        ''' FilePath, named by FileNameFormat ({1} the posting's reference, {2} the date and time).
        ''' </summary>
        Private Class ModuleFileSave
            Implements IFileSaveProvider
            Private ReadOnly _spreadsheetAPI As ISpreadsheetAPI
            Public Sub New(spreadsheetAPI As ISpreadsheetAPI)
                _spreadsheetAPI = spreadsheetAPI
            End Sub
            Public Function SaveToFile(options As FileSaveOptionsDTO, reference As String) As Boolean Implements IFileSaveProvider.SaveToFile
                _spreadsheetAPI.ExportActiveSheet(Path.Combine(options.FilePath, String.Format(If(options.FileNameFormat, "{1}"), "", reference, Date.Now.ToString("yyyyMMddHHmmss"))), options.FileSaveFormat)
                Return True
            End Function
        End Class
    End Class

    ''' <summary>The base of the IxleVo transaction modules (journals, ledger batches).</summary>
    Public MustInherit Class TransactionsExceleratorBase
        Inherits ExceleratorBase

        Public Sub New(api As IBusinessAPI)
            MyBase.New(api)
        End Sub

        ''' <summary>Clears every range after the user agrees; nothing while a range fails validation.</summary>
        Public Function ClearAllRanges() As Boolean
            DefineRanges()
            If ValidateRanges().Any() OrElse Not DisplayYesNoConfirmation("Do you want to clear all ranges on the sheet?") Then Return False
            SpreadsheetIOAPI.ClearAllRanges()
            Return True
        End Function
    End Class
End Namespace
