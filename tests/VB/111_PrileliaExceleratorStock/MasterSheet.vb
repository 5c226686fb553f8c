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

Namespace IxleVoMasterModules

    ''' <summary>What the add-in's dialogs would show; confirmations are answered yes, warnings on a save with continue.</summary>
    Public Class ShownToUser
        Implements IHandleEvent(Of DisplayConfirmationEvent), IHandleEvent(Of InformationEvent), IHandleEvent(Of ValidationResultsAlertEvent),
            IHandleEvent(Of BusinessErrorDTOEvent), IHandleEvent(Of AppExceptionEvent), IHandleEvent(Of RangeValidationResultsEvent), IHandleEvent(Of BusinessWarningUIEvent)

        Public ReadOnly Messages As New List(Of String)
        Public ReadOnly Errors As New List(Of ErrorMessageDTO)

        Public Sub Handle(e As DisplayConfirmationEvent) Implements IHandleEvent(Of DisplayConfirmationEvent).Handle
            ' Confirmations are answered yes so the module goes on without a dialog.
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
            ' Each warning is recorded like an error, then continued past. ApplyToAllThisType
            ' answers later warnings of the same type.
            Errors.Add(e.WarningArgs.WarningData)
            e.WarningArgs.ContinueSelected = True
            e.WarningArgs.ApplyToAllThisType = True
        End Sub

        Public Overrides Function ToString() As String
            ' Messages come first, then "MessageId Description" for each error, joined by "; ".
            ' Tests pass this as assert failure text.
            Return String.Join("; ", Messages.Concat(Errors.Select(Function(e) e.MessageId & " " & e.Description)))
        End Function
    End Class

    ''' <summary>The licence check that the tests of the saving itself stand behind.</summary>
    Public Class LicensedCheck
        Implements ILicenceCheck
        ''' <summary>
        ''' The answer is licensed Standard for any product code.
        ''' </summary>
        Public Function GetLicenceSummary(productCode As String) As LicenceDataDTO Implements ILicenceCheck.GetLicenceSummary
            Return New LicenceDataDTO() With {.IsLicenced = True, .LicenceType = LicenceType.Standard}
        End Function
        Public ReadOnly Property LicenceType As LicenceType = LicenceType.Standard Implements ILicenceCheck.LicenceType
    End Class

    ''' <summary>
    ''' A master sheet in Excel (one record a row, rows 2 to 6), on the demo company's database that
    ''' the connection settings name, with a module as its factory makes it in the add-in's scope.
    ''' </summary>
    Public Class MasterSheet
        Public ReadOnly Property Db As New StandardDatabase()
        Public ReadOnly Property Excel As New Excel.Application()
        Public ReadOnly Property User As New ShownToUser()
        Public ReadOnly Property Sheet As Excel.Worksheet

        ''' <summary>The ranges, each a property's full name and its column.</summary>
        Public Sub New(ParamArray ranges As (Name As String, Column As String)())
            ' Wait blocks until the connection settings for "ixlevo" are saved, so modules created
            ' afterwards connect there.
            Db.ConnectionService().SaveConnectionSettings(New DBConnectionParametersArgs(Db.Model("ixlevo"))).Wait()
            Sheet = CType(Excel.Workbooks.Add().ActiveSheet, Excel.Worksheet)
            For Each range In ranges
                ' Each range is named sheet name, "__", then the property name. On a sheet named
                ' Sheet1, ("StockDTO.Warehouse", "A") gives Sheet1__StockDTO.Warehouse referring
                ' to =Sheet1!$A$2:$A$6.
                Excel.ActiveWorkbook.Names.Add(Sheet.Name & "__" & range.Name, "=" & Sheet.Name & "!$" & range.Column & "$2:$" & range.Column & "$6")
            Next
        End Sub

        ''' <summary>The add-in's scope (Excel, its dialogs) and the module the factory makes in it.</summary>
        Public Function Create(factory As Prilelia.Excelerator.IExceleratorFactory) As Prilelia.Excelerator.Core.ExceleratorBase
            Dim builder As New ContainerBuilder()
            builder.RegisterEventing()
            builder.RegisterInstance(Excel).As(Of Excel.Application)()
            ' One GlobalEventHandler is made per lifetime scope and is also resolvable as the
            ' handler for IGlobalEvent.
            builder.RegisterType(Of Prilelia.Excelerator.ExceleratorFactoryBase.GlobalEventHandler)().AsSelf().As(Of IHandleEvent(Of IGlobalEvent))().InstancePerLifetimeScope()
            ' One ShownToUser instance is registered for all seven event types, so each dialog
            ' event is answered and recorded in User.
            builder.RegisterInstance(User).As(Of IHandleEvent(Of DisplayConfirmationEvent), IHandleEvent(Of InformationEvent), IHandleEvent(Of ValidationResultsAlertEvent))() _
                .As(Of IHandleEvent(Of BusinessErrorDTOEvent), IHandleEvent(Of AppExceptionEvent), IHandleEvent(Of RangeValidationResultsEvent))().As(Of IHandleEvent(Of BusinessWarningUIEvent))()
            ' The factory builds its module from this container, so it sees this Excel instance
            ' and these handlers.
            Return factory.CreateExcelerator(builder.Build())
        End Function

        ''' <summary>Rows 2 to 6 emptied, and what the user was shown forgotten.</summary>
        Public Sub Clear()
            ' Columns A to Z of rows 2 to 6 cover every named range this sheet can hold.
            Sheet.Range("A2:Z6").Value = Nothing
            User.Messages.Clear()
            User.Errors.Clear()
        End Sub

        ''' <summary>A row of values from column A on.</summary>
        Public Sub Row(row As Integer, ParamArray values As Object())
            For i = 0 To values.Length - 1
                ' Excel cells are 1-based, so values(0) goes to column A.
                Sheet.Cells(row, i + 1).Value = values(i)
            Next
        End Sub

        Public Function Cell(address As String) As Object
            Return Sheet.Range(address).Value
        End Function

        Public Function Scalar(sql As String) As Object
            Using connection As New MySqlConnector.MySqlConnection("Server=" & Db.Socket & ";Database=ixlevo;User ID=ixlevo;Password=ixlevo")
                connection.Open()
                Using command As New MySqlConnector.MySqlCommand(sql, connection)
                    ' ExecuteScalar returns the first column of the first row, or Nothing when the
                    ' query returns no rows.
                    Return command.ExecuteScalar()
                End Using
            End Using
        End Function
    End Class
End Namespace
