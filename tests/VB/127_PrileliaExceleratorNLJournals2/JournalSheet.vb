Imports Autofac
Imports Autofac.Events
Imports Prilelia.API.Types.Core
Imports Prilelia.API.Types.Licence
Imports Prilelia.DTO.Base
Imports Prilelia.Excelerator.Types.Events
Imports Prilelia.Sage1000.UI.Models
Imports Prilelia.Sage1000.UI.Services
Imports Tests.IxleVoStandard
Imports Excel = Microsoft.Office.Interop.Excel

Namespace IxleVoNLJournalsModule

    ''' <summary>What the add-in's dialogs would show: confirmations are answered yes.</summary>
    Public Class ShownToUser
        Implements IHandleEvent(Of DisplayConfirmationEvent), IHandleEvent(Of InformationEvent), IHandleEvent(Of ValidationResultsAlertEvent),
            IHandleEvent(Of BusinessErrorDTOEvent), IHandleEvent(Of AppExceptionEvent), IHandleEvent(Of RangeValidationResultsEvent), IHandleEvent(Of BusinessWarningUIEvent)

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
        ''' <summary>Go on past a warning; shown again for the same record, it is declined, so a save that asks for ever stops.</summary>
        Public Sub Handle(e As BusinessWarningUIEvent) Implements IHandleEvent(Of BusinessWarningUIEvent).Handle
            Messages.Add(e.WarningArgs.WarningData.MessageId)
            e.WarningArgs.ContinueSelected = Messages.Where(Function(m) m = e.WarningArgs.WarningData.MessageId).Count() = 1
        End Sub
    End Class

    ''' <summary>The licence check that the tests of the posting itself stand behind.</summary>
    Public Class LicensedCheck
        Implements ILicenceCheck
        Public Function GetLicenceSummary(productCode As String) As LicenceDataDTO Implements ILicenceCheck.GetLicenceSummary
            Return New LicenceDataDTO() With {.IsLicenced = True, .LicenceType = LicenceType.Standard}
        End Function
        Public ReadOnly Property LicenceType As LicenceType = LicenceType.Standard Implements ILicenceCheck.LicenceType
    End Class

    ''' <summary>The module's factory as the module definition names it, with its objects in reach.</summary>
    Public Class JournalFactory
        Inherits Prilelia.Excelerator.NLJournals2.ExceleratorFactory
        Public Function GetObject(Of T)(name As String) As T
            Return DirectCast(ApplicationContext.GetObject(name), T)
        End Function
    End Class

    ''' <summary>
    ''' A journal sheet in Excel, on the demo company's database that the connection settings name,
    ''' with the NL journals module as its factory makes it in the add-in's scope.
    ''' </summary>
    Public Class JournalSheet
        Public ReadOnly Property Db As New StandardDatabase()
        Public ReadOnly Property Excel As New Excel.Application()
        Public ReadOnly Property User As New ShownToUser()
        Public ReadOnly Property Sheet As Excel.Worksheet
        ''' <summary>The factory that made the last module.</summary>
        Public Property Factory As JournalFactory

        Public Sub New()
            Db.ConnectionService().SaveConnectionSettings(New DBConnectionParametersArgs(Db.Model("ixlevo"))).Wait()
            Sheet = CType(Excel.Workbooks.Add().ActiveSheet, Excel.Worksheet)
            For Each range In {("NLJournalDTO.Description", "A"), ("NLJournalDTO.Dated", "B"), ("NLJournalDTO.EffectiveDate", "C"),
                               ("NLJournalDetailDTO.NominalCode", "D"), ("NLJournalDetailDTO.TransactionValue", "E"), ("NLJournalDTO.ItemNo", "F")}
                Excel.ActiveWorkbook.Names.Add(Sheet.Name & "__" & range.Item1, "=" & Sheet.Name & "!$" & range.Item2 & "$2:$" & range.Item2 & "$5")
            Next
        End Sub

        ''' <summary>The add-in's scope (Excel, its dialogs) and the module the factory makes in it.</summary>
        Public Function JournalModule(Optional licensed As Boolean = False) As Prilelia.Excelerator.NLJournals2.NLJournalsExcelerator
            Dim builder As New ContainerBuilder()
            builder.RegisterEventing()
            builder.RegisterInstance(Excel).As(Of Excel.Application)()
            builder.RegisterType(Of Prilelia.Excelerator.ExceleratorFactoryBase.GlobalEventHandler)().AsSelf().As(Of IHandleEvent(Of IGlobalEvent))().InstancePerLifetimeScope()
            builder.RegisterInstance(User).As(Of IHandleEvent(Of DisplayConfirmationEvent), IHandleEvent(Of InformationEvent), IHandleEvent(Of ValidationResultsAlertEvent))() _
                .As(Of IHandleEvent(Of BusinessErrorDTOEvent), IHandleEvent(Of AppExceptionEvent), IHandleEvent(Of RangeValidationResultsEvent))().As(Of IHandleEvent(Of BusinessWarningUIEvent))()
            Factory = New JournalFactory()
            Dim excelerator = CType(Factory, Prilelia.Excelerator.IExceleratorFactory).CreateExcelerator(builder.Build())
            If licensed Then
                Factory.GetObject(Of Prilelia.IxleVo.NLJournals2.NLJournalsAPI)("NLJournalsAPI").LicenceCheck = New LicensedCheck()
            End If
            Return CType(excelerator, Prilelia.Excelerator.NLJournals2.NLJournalsExcelerator)
        End Function

        Public Sub Clear()
            Sheet.Range("A2:F5").Value = Nothing
            User.Messages.Clear()
            User.Errors.Clear()
        End Sub

        ''' <summary>A journal on the sheet: its header on row 2, a line a row from row 2.</summary>
        Public Sub Journal(description As String, dated As Date, ParamArray lines As (Code As String, Amount As Double)())
            Clear()
            Sheet.Range("A2").Value = description
            Sheet.Range("B2").Value = dated
            Sheet.Range("C2").Value = dated
            For i = 0 To lines.Length - 1
                Sheet.Range("D" & (i + 2)).Value = lines(i).Code
                Sheet.Range("E" & (i + 2)).Value = lines(i).Amount
            Next
        End Sub

        Public Function Cell(address As String) As Object
            Return Sheet.Range(address).Value
        End Function
    End Class
End Namespace
