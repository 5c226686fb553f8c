Imports Autofac
Imports Autofac.Events
Imports Prilelia.API.Types.Core
Imports Prilelia.API.Types.Licence
Imports Prilelia.DTO.Base
Imports Prilelia.Excelerator.Types.Events
Imports Prilelia.Sage1000.UI.Services
Imports Tests.IxleVoStandard
Imports Excel = Microsoft.Office.Interop.Excel

Namespace IxleVoPriceListModule

    ''' <summary>What the add-in's dialogs would show: confirmations are answered yes, a warning with OK on its default option.</summary>
    Public Class ShownToUser
        Implements IHandleEvent(Of DisplayConfirmationEvent), IHandleEvent(Of InformationEvent), IHandleEvent(Of ValidationResultsAlertEvent),
            IHandleEvent(Of BusinessErrorDTOEvent), IHandleEvent(Of AppExceptionEvent), IHandleEvent(Of RangeValidationResultsEvent), IHandleEvent(Of BusinessWarningUIEvent)

        ''' <summary>
        ''' Holds the text of information events and the messages of application exceptions, in the
        ''' order they were raised. Tests read it to see what a user would have been told.
        ''' </summary>
        Public ReadOnly Messages As New List(Of String)
        ''' <summary>
        ''' Collects every validation result, business error and warning the handlers receive.
        ''' Assertions can then look for a row's SourceId and MessageId after a batch has run.
        ''' </summary>
        Public ReadOnly Errors As New List(Of ErrorMessageDTO)

        ''' <summary>
        ''' Answering every confirmation with True means any step that asks before going on always
        ''' proceeds.
        ''' </summary>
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
        Public Sub Handle(e As BusinessWarningUIEvent) Implements IHandleEvent(Of BusinessWarningUIEvent).Handle
            ' The warning is recorded before it is answered. It is then marked as continued and
            ' handled, so the caller goes on as if the user had accepted it.
            Errors.Add(e.WarningArgs.WarningData)
            e.WarningArgs.ContinueSelected = True
            e.WarningArgs.WarningData.HasBeenHandled = True
            ' DefaultOption is used as an index into OptionList. For example, DefaultOption 1 with
            ' options {"Yes", "No"} selects "No". If OptionList is Nothing or the index is out of
            ' range, ElementAtOrDefault gives the element type's default, so SelectedOption can
            ' end up Nothing.
            e.WarningArgs.WarningData.SelectedOption = e.WarningArgs.WarningData.OptionList?.ElementAtOrDefault(e.WarningArgs.WarningData.DefaultOption)
        End Sub
    End Class

    ''' <summary>The licence check that the tests of the saving itself stand behind.</summary>
    Public Class LicensedCheck
        Implements ILicenceCheck
        Public Function GetLicenceSummary(productCode As String) As LicenceDataDTO Implements ILicenceCheck.GetLicenceSummary
            ' Every product code gets the same licensed Standard summary, whatever code is passed
            ' in.
            Return New LicenceDataDTO() With {.IsLicenced = True, .LicenceType = LicenceType.Standard}
        End Function
        Public ReadOnly Property LicenceType As LicenceType = LicenceType.Standard Implements ILicenceCheck.LicenceType
    End Class

    ''' <summary>The module's factory as the module definition names it, with its objects in reach.</summary>
    Public Class PriceListFactory
        Inherits Prilelia.Excelerator.PriceList.ExceleratorFactory
        ''' <summary>
        ''' Finds an object by name in the factory's ApplicationContext. DirectCast throws
        ''' InvalidCastException when the object is not a T, rather than returning Nothing.
        ''' </summary>
        Public Function GetObject(Of T)(name As String) As T
            Return DirectCast(ApplicationContext.GetObject(name), T)
        End Function
    End Class

    ''' <summary>
    ''' A price list sheet in Excel (products down column A, one purchase price list block), on the
    ''' demo company's database that the connection settings name, with the price list module as its
    ''' factory makes it in the add-in's scope.
    ''' </summary>
    Public Class PriceListSheet
        Public ReadOnly Property Db As New StandardDatabase()
        ''' <summary>
        ''' Each sheet starts its own Excel application and never shares one with another sheet.
        ''' </summary>
        Public ReadOnly Property Excel As New Excel.Application()
        Public ReadOnly Property User As New ShownToUser()
        Public ReadOnly Property Sheet As Excel.Worksheet
        Public Property Factory As PriceListFactory

        Public Sub New()
            ' Wait blocks until the asynchronous save of the "ixlevo" connection settings has
            ' finished, so the settings are stored before the constructor returns and before any
            ' module is created.
            Db.ConnectionService().SaveConnectionSettings(New DBConnectionParametersArgs(Db.Model("ixlevo"))).Wait()
            ' A fresh workbook is added, and its active sheet is the one every other helper here
            ' reads and writes.
            Sheet = CType(Excel.Workbooks.Add().ActiveSheet, Excel.Worksheet)
        End Sub

        Public Sub Name(rangeName As String, address As String)
            ' Names are added to the workbook, prefixed with the sheet name and two underscores.
            ' For example, on "Sheet1", Name("Price", "A2:A10") adds "Sheet1__Price" referring to
            ' "=Sheet1!A2:A10".
            Excel.ActiveWorkbook.Names.Add(Sheet.Name & "__" & rangeName, "=" & Sheet.Name & "!" & address)
        End Sub

        ''' <summary>The add-in's scope (Excel, its dialogs) and the module the factory makes in it.</summary>
        Public Function PriceListModule(Optional licensed As Boolean = False) As Prilelia.Excelerator.PriceList.Excelerator
            ' Each call builds a new container. It holds the eventing support, this sheet's Excel
            ' instance, one global event handler per lifetime scope, and User as the dialog
            ' handler.
            Dim builder As New ContainerBuilder()
            builder.RegisterEventing()
            builder.RegisterInstance(Excel).As(Of Excel.Application)()
            builder.RegisterType(Of Prilelia.Excelerator.ExceleratorFactoryBase.GlobalEventHandler)().AsSelf().As(Of IHandleEvent(Of IGlobalEvent))().InstancePerLifetimeScope()
            ' The same User instance is registered under all seven handler interfaces, so every
            ' dialog event raised in the scope lands in its lists.
            builder.RegisterInstance(User).As(Of IHandleEvent(Of DisplayConfirmationEvent), IHandleEvent(Of InformationEvent), IHandleEvent(Of ValidationResultsAlertEvent))() _
                .As(Of IHandleEvent(Of BusinessErrorDTOEvent), IHandleEvent(Of AppExceptionEvent), IHandleEvent(Of RangeValidationResultsEvent))().As(Of IHandleEvent(Of BusinessWarningUIEvent))()
            ' Factory is replaced on each call, so GetObject afterwards reaches only the objects
            ' of the most recently created module.
            Factory = New PriceListFactory()
            Dim excelerator = CType(Factory, Prilelia.Excelerator.IExceleratorFactory).CreateExcelerator(builder.Build())
            If licensed Then
                ' The check is swapped only after CreateExcelerator has run, through the API
                ' object looked up by name in the factory's context. Without licensed, the API
                ' keeps the check it was made with.
                Factory.GetObject(Of Prilelia.IxleVo.PriceList.PriceListAPI)("PriceListAPI").LicenceCheck = New LicensedCheck()
            End If
            Return CType(excelerator, Prilelia.Excelerator.PriceList.Excelerator)
        End Function

        Public Function Cell(address As String) As Object
            ' Returns the cell's Value as Excel hands it back: numbers come as Double and an empty
            ' cell as Nothing.
            Return Sheet.Range(address).Value
        End Function

        Public Function Scalar(sql As String) As Object
            ' A new connection to the ixlevo database through Db.Socket is opened for every query
            ' and closed by Using when it returns.
            Using connection As New MySqlConnector.MySqlConnection("Server=" & Db.Socket & ";Database=ixlevo;User ID=ixlevo;Password=ixlevo")
                connection.Open()
                Using command As New MySqlConnector.MySqlCommand(sql, connection)
                    ' Gives the first column of the first row; a query with no rows returns
                    ' Nothing.
                    Return command.ExecuteScalar()
                End Using
            End Using
        End Function

        Public Sub Execute(sql As String)
            ' Runs the statement through Scalar and discards its result.
            Scalar(sql)
        End Sub
    End Class
End Namespace
