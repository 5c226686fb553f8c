Imports System.Reflection
Imports Autofac
Imports Autofac.Events
Imports Prilelia.Excelerator.Analyser
Imports Prilelia.Excelerator.Types.Events
Imports Prilelia.Sage1000.UI.Models
Imports Prilelia.Sage1000.UI.Services
Imports Prilelia.DTO.Base
Imports Tests.IxleVoStandard
Imports Xunit
Imports Excel = Microsoft.Office.Interop.Excel

Namespace IxleVoAnalyserModule

    ''' <summary>What the add-in's dialogs would show: confirmations are answered yes.</summary>
    Public Class ShownToUser
        Implements IHandleEvent(Of DisplayConfirmationEvent), IHandleEvent(Of InformationEvent), IHandleEvent(Of ValidationResultsAlertEvent),
            IHandleEvent(Of BusinessErrorDTOEvent), IHandleEvent(Of AppExceptionEvent), IHandleEvent(Of RangeValidationResultsEvent)

        Public ReadOnly Messages As New List(Of String)
        Public ReadOnly Errors As New List(Of ErrorMessageDTO)

        Public Sub Handle(e As DisplayConfirmationEvent) Implements IHandleEvent(Of DisplayConfirmationEvent).Handle
            e.Result = True
        End Sub
        Public Sub Handle(e As InformationEvent) Implements IHandleEvent(Of InformationEvent).Handle
            Messages.Add(e.Message)
        End Sub
        Public Sub Handle(e As ValidationResultsAlertEvent) Implements IHandleEvent(Of ValidationResultsAlertEvent).Handle
            Errors.AddRange(e.validationResults)
        End Sub
        Public Sub Handle(e As BusinessErrorDTOEvent) Implements IHandleEvent(Of BusinessErrorDTOEvent).Handle
            Errors.Add(e.ErrorMessageDto)
        End Sub
        Public Sub Handle(e As AppExceptionEvent) Implements IHandleEvent(Of AppExceptionEvent).Handle
            Messages.Add(e.Exception.Message)
        End Sub
        Public Sub Handle(e As RangeValidationResultsEvent) Implements IHandleEvent(Of RangeValidationResultsEvent).Handle
            Errors.AddRange(e.validationResults)
        End Sub
    End Class

    ''' <summary>The module's factory as the module definition names it, with its objects in reach.</summary>
    Public Class AnalyserFactory
        Inherits Prilelia.Excelerator.Analyser.ExceleratorFactory
        Public Function GetObject(Of T)(name As String) As T
            Return DirectCast(ApplicationContext.GetObject(name), T)
        End Function
    End Class

    ''' <summary>
    ''' An analyser sheet in Excel (nominal codes, descriptions and this year's periods), on the demo
    ''' company's database that the connection settings name, with the module as its factory makes it.
    ''' </summary>
    Public Class AnalyserSheet
        Public ReadOnly Property Db As New StandardDatabase()
        Public ReadOnly Property Excel As New Excel.Application()
        Public ReadOnly Property User As New ShownToUser()
        Public ReadOnly Property Sheet As Excel.Worksheet

        Public Sub New()
            Db.ConnectionService().SaveConnectionSettings(New DBConnectionParametersArgs(Db.Model("ixlevo"))).Wait()
            Sheet = CType(Excel.Workbooks.Add().ActiveSheet, Excel.Worksheet)
            For Each range In {("BudgetActualsDTO.Code", "A"), ("BudgetActualsDTO.Description", "B"),
                               ("BudgetActualsDTO.CurrentYearActuals.Period02", "C")}
                Excel.ActiveWorkbook.Names.Add(Sheet.Name & "__" & range.Item1, "=" & Sheet.Name & "!$" & range.Item2 & "$2:$" & range.Item2 & "$9")
            Next
        End Sub

        Public Function AnalyserModule() As Excelerator
            Dim builder As New ContainerBuilder()
            builder.RegisterEventing()
            builder.RegisterInstance(Excel).As(Of Excel.Application)()
            builder.RegisterType(Of Prilelia.Excelerator.ExceleratorFactoryBase.GlobalEventHandler)().AsSelf().As(Of IHandleEvent(Of IGlobalEvent))().InstancePerLifetimeScope()
            builder.RegisterInstance(User).As(Of IHandleEvent(Of DisplayConfirmationEvent), IHandleEvent(Of InformationEvent), IHandleEvent(Of ValidationResultsAlertEvent))() _
                .As(Of IHandleEvent(Of BusinessErrorDTOEvent), IHandleEvent(Of AppExceptionEvent), IHandleEvent(Of RangeValidationResultsEvent))()
            Dim factory As New AnalyserFactory()
            Return CType(CType(factory, Prilelia.Excelerator.IExceleratorFactory).CreateExcelerator(builder.Build()), Excelerator)
        End Function

        Public Function Cell(address As String) As Object
            Return Sheet.Range(address).Value
        End Function
    End Class

    <Collection("IxleVo standard")>
    Public Class AnalyserModuleTests
        Implements IClassFixture(Of AnalyserSheet)

        Private ReadOnly _sheet As AnalyserSheet

        Public Sub New(sheet As AnalyserSheet)
            _sheet = sheet
        End Sub

        ''' <summary>The download as the download form hands it on (OK with a code range, no budgets).</summary>
        Private Shared Sub ImportIntoSheet(excelerator As Excelerator, view As BudgetDownloadView)
            Dim import = GetType(Excelerator).GetMethod("ImportIntoSheet", BindingFlags.NonPublic Or BindingFlags.Instance)
            Try
                import.Invoke(excelerator, {view, False, Activator.CreateInstance(import.GetParameters()(2).ParameterType)})
            Catch e As TargetInvocationException
                Throw e.InnerException
            End Try
        End Sub

        <Fact>
        Public Sub ADrillDownOutsideTheRangesIsRefused()
            Dim excelerator = _sheet.AnalyserModule()
            _sheet.Sheet.Range("H20").Select()

            Dim refused = Assert.ThrowsAny(Of Exception)(Sub() excelerator.TransactionDrillDown(Nothing))

            Assert.Equal("Not in a valid excel cell for transaction drilldown", refused.Message)
        End Sub
    End Class
End Namespace
