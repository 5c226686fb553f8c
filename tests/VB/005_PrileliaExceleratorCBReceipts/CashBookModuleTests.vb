Imports Autofac
Imports Autofac.Events
Imports Prilelia.API.Types.Core
Imports Prilelia.API.Types.Licence
Imports Prilelia.DTO.Base
Imports Prilelia.Excelerator.Types.Events
Imports Prilelia.IxleVo.Finance.Types.CB
Imports Prilelia.IxleVo.Finance.Types.CB.DTO
Imports Prilelia.Sage1000.UI.Models
Imports Prilelia.Sage1000.UI.Services
Imports Tests.IxleVoStandard
Imports Xunit
Imports Excel = Microsoft.Office.Interop.Excel

Namespace IxleVoCashBookModule

    ''' <summary>
    ''' The cash book module (005) as its factory and object definitions join it in the add-in's
    ''' scope, over its server (081) on the demo company: a receipt batch on bank B01, a receipt a
    ''' row, its line on the same row.
    ''' </summary>
    <Collection("IxleVo standard")>
    Public Class CashBookModuleTests
        Implements IClassFixture(Of CashBookSheet)

        Private ReadOnly _sheet As CashBookSheet

        Public Sub New(sheet As CashBookSheet)
            _sheet = sheet
        End Sub

        ''' <summary>
        ''' Save is expected to write the batch number into the batch object the caller passed, so
        ''' the batch is read before saving and checked afterwards; the reference comes back on the
        ''' returned DTO and must also appear among the multi-company references with the receipt's
        ''' description.
        ''' </summary>
        <Fact>
        Public Sub ASavedReceiptTakesABatchNumberAndAMultiCompanyReference()
            Dim api = _sheet.LicensedCashBookAPI()
            Dim receipts = Receipt("C001", "CHQ600")
            Dim batch = receipts.BatchList(0)

            ' Save returns the receipts typed as the API's base return type, so the cast is needed
            ' to reach ErrorList and Reference.
            Dim saved = CType(api.Save(receipts), CBReceiptsBaseDTO)

            Assert.Empty(saved.ErrorList)
            Assert.False(String.IsNullOrWhiteSpace(saved.Reference))
            Assert.False(String.IsNullOrWhiteSpace(batch.BatchNo))
            ' "Takings" is the description Receipt gives every receipt, so it ties the listed
            ' reference to the one just saved.
            Assert.Contains(api.GetMultiCompanyReferences(), Function(r) r.ReferenceID = saved.Reference AndAlso r.Description = "Takings")
        End Sub

        <Fact>
        Public Sub AReceiptFromAnUnknownCustomerFailsValidationAndIsNotSaved()
            Dim api = _sheet.LicensedCashBookAPI()
            Dim receipts = Receipt("C999", "CHQ601")

            ' Validate is called on a second, separate receipt built the same way, so the receipt
            ' that is then saved has not been touched by validation.
            Assert.Contains(api.Validate(Receipt("C999", "CHQ601")), Function(e) e.MessageId = "ValidCustomerInvalidCustomer")
            Dim saved = CType(api.Save(receipts), CBReceiptsBaseDTO)

            ' Distinct collapses the repeated message for the same customer into one, so the
            ' assertion needs exactly one kind of error and no other.
            Assert.Equal({"ValidCustomerInvalidCustomer"}, saved.ErrorList.Select(Function(e) e.MessageId).Distinct())
            ' The failed save must leave the caller's batch without a batch number and the result
            ' without a reference.
            Assert.True(String.IsNullOrWhiteSpace(receipts.BatchList(0).BatchNo))
            Assert.True(String.IsNullOrWhiteSpace(saved.Reference))
        End Sub

        <Fact>
        Public Sub TheSheetsReceiptsAreSavedAndTheirBatchNumberWrittenBack()
            Dim excelerator = _sheet.CashBookModule(licensed:=True)
            ' Two receipts go on sheet rows 2 and 3; only A2 holds the bank, so both rows belong
            ' to one batch.
            _sheet.Receipts(("C001", "CHQ620", 10), ("C001", "CHQ621", 20))

            excelerator.SaveBatch()

            ' Single fails if the save reports more or fewer than one message ending in " saved".
            Dim saved = Assert.Single(_sheet.User.Messages, Function(m) m.EndsWith(" saved"))
            ' The message must end with the batch number written back into J2, which ties the
            ' message to the write-back.
            Assert.EndsWith(CStr(_sheet.Cell("J2")) & " saved", saved)
            ' Both rows of the one batch carry the same batch number.
            Assert.Equal(_sheet.Cell("J2"), _sheet.Cell("J3"))
        End Sub

        <Fact>
        Public Sub AnUnknownCustomerOnTheSheetComesBackOnItsOwnRow()
            Dim excelerator = _sheet.CashBookModule(licensed:=True)
            _sheet.Receipts(("C001", "CHQ610", 10), ("C999", "CHQ611", 20))

            excelerator.ValidateBatch()

            ' The server's customer check names an unknown customer without a payer name twice.
            Dim failure = Assert.Single(_sheet.User.Errors.Select(Function(e) (e.MessageId, Row:=CInt(e.SourceId))).Distinct())
            ' The named ranges start at sheet row 2, so SourceId 2 is sheet row 3, where C999 was
            ' written.
            Assert.Equal(("ValidCustomerInvalidCustomer", 2), failure) ' the receipt on the second row of the range
        End Sub

        <Fact>
        Public Sub TheDownloadPutsTheChosenReferencesBatchesBackOnTheSheet()
            Dim excelerator = _sheet.CashBookModule(licensed:=True)
            _sheet.Receipts(("C001", "CHQ630", 15))
            excelerator.SaveBatch()
            ' Reference and batch number are captured before the range is cleared, so the download
            ' must restore them from the server.
            Dim reference = CStr(_sheet.Cell("K2")), batchNo = _sheet.Cell("J2")
            ' Clearing A2:K5 means every value checked below must come from the download, not from
            ' the earlier save.
            _sheet.Sheet.Range("A2:K5").Value = Nothing
            ' The named object is only reachable after CashBookModule has replaced Factory, which
            ' the call above did.
            Dim source = _sheet.Factory.GetObject(Of Prilelia.Excelerator.CBReceipts.ReceiptsExcelMetaDataSource)("ReceiptsExcelMetaDataSource")
            ' The replacement browse keeps the original's cash book API and answers with the saved
            ' reference, so no window is needed.
            source.ReferencesBrowse = New PickedReference(source.ReferencesBrowse.CashBookAPI) With {.Pick = reference}

            excelerator.DownloadInformation()

            ' Columns are checked in the order A, B, C, F, J, K against bank, customer, cheque,
            ' nominal code, batch number and reference.
            Assert.Equal({"B01", "C001", "CHQ630", "100-4000", batchNo, reference}, {"A2", "B2", "C2", "F2", "J2", "K2"}.Select(Function(c) _sheet.Cell(c)))
        End Sub

        <Fact>
        Public Sub TheCustomerBrowseListsTheCompanysCustomers()
            ' What the browse's window (WPF) would list, through the module's browse API.
            _sheet.CashBookModule()
            Dim source = _sheet.Factory.GetObject(Of Prilelia.Excelerator.CBReceipts.ReceiptsExcelMetaDataSource)("ReceiptsExcelMetaDataSource")
            ' Trim makes the match independent of any padding on the stored account codes.
            Assert.Contains("C001", source.CustomersBrowse.FinanceBrowseAPI.GetCustomers().Select(Function(a) a.AccountCode.Trim()))
        End Sub

        <Fact>
        Public Sub AnUnlicensedSaveStopsAtTheLicence()
            ' Without licensed:=True the CBMultiCompanyAPI keeps its own licence check, so saving
            ' meets the licence exception.
            Dim excelerator = _sheet.CashBookModule()
            _sheet.Receipts(("C001", "CHQ612", 10))

            Assert.Throws(Of Prilelia.API.Framework.Exceptions.PrileliaLicenceException)(Sub() excelerator.SaveBatch())

            ' Receipts cleared J2, and the throwing save writes nothing back, so the cell stays
            ' empty and reads as Nothing.
            Assert.Null(_sheet.Cell("J2"))
        End Sub

        ''' <summary>A receipt on bank B01 dated 12/03/2026 with one goods line of 10.</summary>
        Private Shared Function Receipt(customer As String, cheque As String) As CBReceiptsBaseDTO
            ' The description is what the first test looks for among the multi-company references.
            Dim receipts As New CBReceiptsBaseDTO() With {.Description = "Takings"}
            Dim batch As New CBBatchDTO() With {.Account = "B01"}
            receipts.BatchList.Add(batch)
            ' CreateItem and CreateDetail are the only way the item and line reach the batch; the
            ' results are cast only to set their fields.
            Dim item = CType(batch.CreateItem(), CBItemDTO)
            item.Account = customer
            item.ItemNo = cheque
            item.Dated = New Date(2026, 3, 12)
            item.EffectiveDate = New Date(2026, 3, 12)
            Dim line = CType(item.CreateDetail(), CBDetailDTO)
            line.NominalCode = "100-4000"
            line.TransactionValue = 10
            line.VATCode = "1"
            line.GoodsVATIndicator = "G"
            Return receipts
        End Function
    End Class

    ''' <summary>What the add-in's dialogs would show: confirmations are answered yes.</summary>
    Public Class ShownToUser
        Implements IHandleEvent(Of DisplayConfirmationEvent), IHandleEvent(Of InformationEvent), IHandleEvent(Of ValidationResultsAlertEvent),
            IHandleEvent(Of BusinessErrorDTOEvent), IHandleEvent(Of AppExceptionEvent), IHandleEvent(Of RangeValidationResultsEvent)

        ''' <summary>
        ''' Text from information events and the messages of application exceptions, in arrival
        ''' order.
        ''' </summary>
        Public ReadOnly Messages As New List(Of String)
        ''' <summary>
        ''' Errors from both validation-result events and from business-error events, so tests can
        ''' read MessageId and SourceId.
        ''' </summary>
        Public ReadOnly Errors As New List(Of ErrorMessageDTO)

        Public Sub Handle(e As DisplayConfirmationEvent) Implements IHandleEvent(Of DisplayConfirmationEvent).Handle
            ' Answering yes lets a save or download that asks for confirmation carry on without a
            ' dialog.
            e.Result = True
        End Sub
        Public Sub Handle(e As InformationEvent) Implements IHandleEvent(Of InformationEvent).Handle
            Messages.Add(e.Message)
        End Sub
        Public Sub Handle(e As ValidationResultsAlertEvent) Implements IHandleEvent(Of ValidationResultsAlertEvent).Handle
            ' The validation-results event and the range-validation event feed the same list, so a
            ' test need not know which one the module raised.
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

    ''' <summary>The reference look-up with the user's pick in place of its window (WPF, which does not run here).</summary>
    Public Class PickedReference
        Inherits Prilelia.Excelerator.CBReceipts.Browse.CBReferences
        ''' <summary>
        ''' Must equal exactly one ReferenceID in the browse's data, or Single throws inside
        ''' DisplayBrowse.
        ''' </summary>
        Public Property Pick As String
        Public Sub New(api As ICashBookAPI)
            MyBase.New(Prilelia.Excelerator.IxleVo.ExceleratorBase.CreateBrowseParams())
            ' The API comes from the browse being replaced, so the data it lists is the same
            ' server's.
            CashBookAPI = api
        End Sub
        Public Overrides Function DisplayBrowse() As Boolean
            ' The row whose ReferenceID matches Pick is copied into the browse's results at Index,
            ' as a user's choice in the window would be.
            CopyResults(Index, GetData().Single(Function(r) r.ReferenceID = Pick))
            ' Returning True reports the browse as confirmed, so the caller goes on to use the
            ' copied results.
            Return True
        End Function
    End Class

    ''' <summary>The licence check that the tests of the posting itself stand behind.</summary>
    Public Class LicensedCheck
        Implements ILicenceCheck
        Public Function GetLicenceSummary(productCode As String) As LicenceDataDTO Implements ILicenceCheck.GetLicenceSummary
            ' Every product code gets a licensed Standard summary.
            Return New LicenceDataDTO() With {.IsLicenced = True, .LicenceType = LicenceType.Standard}
        End Function
        Public ReadOnly Property LicenceType As LicenceType = LicenceType.Standard Implements ILicenceCheck.LicenceType
    End Class

    ''' <summary>The module's factory as the module definition names it, with its objects in reach.</summary>
    Public Class CashBookFactory
        Inherits Prilelia.Excelerator.CBReceipts.ExceleratorFactory
        Public Function GetObject(Of T)(name As String) As T
            ' DirectCast throws if the named object in the factory's application context is not of
            ' type T.
            Return DirectCast(ApplicationContext.GetObject(name), T)
        End Function
    End Class

    ''' <summary>A cash book sheet in Excel on the demo company, with the module its factory makes.</summary>
    Public Class CashBookSheet
        Public ReadOnly Property Db As New StandardDatabase()
        ''' <summary>
        ''' One Excel instance serves every test in the class, because xUnit shares the fixture
        ''' across them.
        ''' </summary>
        Public ReadOnly Property Excel As New Excel.Application()
        Public ReadOnly Property User As New ShownToUser()
        Public ReadOnly Property Sheet As Excel.Worksheet
        ''' <summary>
        ''' Replaced by each CashBookModule and LicensedCashBookAPI call, so Factory.GetObject
        ''' reaches the objects of the module made last.
        ''' </summary>
        Public Property Factory As CashBookFactory

        Public Sub New()
            ' The connection is saved before any module is created, and Wait blocks until it is
            ' stored.
            Db.ConnectionService().SaveConnectionSettings(New DBConnectionParametersArgs(Db.Model("ixlevo"))).Wait()
            Sheet = CType(Excel.Workbooks.Add().ActiveSheet, Excel.Worksheet)
            For Each range In {("CBBatchDTO.Account", "A"), ("CBItemDTO.Account", "B"), ("CBItemDTO.ItemNo", "C"), ("CBItemDTO.Dated", "D"),
                               ("CBItemDTO.EffectiveDate", "E"), ("CBDetailDTO.NominalCode", "F"), ("CBDetailDTO.TransactionValue", "G"),
                               ("CBDetailDTO.VATCode", "H"), ("CBDetailDTO.GoodsVATIndicator", "I"), ("CBBatchDTO.BatchNo", "J"),
                               ("CBReceiptsBaseDTO.Reference", "K")}
                ' Each column gets a workbook name of the form sheet name, two underscores and DTO
                ' member, covering rows 2 to 5; for a sheet named Sheet1, column A becomes
                ' Sheet1__CBBatchDTO.Account referring to =Sheet1!$A$2:$A$5.
                Excel.ActiveWorkbook.Names.Add(Sheet.Name & "__" & range.Item1, "=" & Sheet.Name & "!$" & range.Item2 & "$2:$" & range.Item2 & "$5")
            Next
        End Sub

        Public Function CashBookModule(Optional licensed As Boolean = False) As Prilelia.Excelerator.CBReceipts.ExceleratorCashBook
            Factory = New CashBookFactory()
            ' Each call builds a new add-in scope, so handlers and eventing start fresh while User
            ' is the same shared instance.
            Dim excelerator = CType(Factory, Prilelia.Excelerator.IExceleratorFactory).CreateExcelerator(AddinScope())
            If licensed Then
                ' The licence check is swapped only after CreateExcelerator, once the factory's
                ' objects exist to be fetched by name.
                Factory.GetObject(Of Prilelia.IxleVo.CBReceipts.CBMultiCompanyAPI)("CBMultiCompanyAPI").LicenceCheck = New LicensedCheck()
            End If
            ' Clearing after creation drops anything recorded by earlier tests or during creation,
            ' so assertions see only the test's own calls.
            User.Messages.Clear()
            User.Errors.Clear()
            Return CType(excelerator, Prilelia.Excelerator.CBReceipts.ExceleratorCashBook)
        End Function

        ''' <summary>The add-in's scope: Excel, its eventing and what the dialogs would show.</summary>
        Private Function AddinScope() As IContainer
            Dim builder As New ContainerBuilder()
            builder.RegisterEventing()
            builder.RegisterInstance(Excel).As(Of Excel.Application)()
            ' One global event handler per lifetime scope, resolvable as itself and as the global
            ' event handler interface.
            builder.RegisterType(Of Prilelia.Excelerator.ExceleratorFactoryBase.GlobalEventHandler)().AsSelf().As(Of IHandleEvent(Of IGlobalEvent))().InstancePerLifetimeScope()
            ' User is registered under all six handler interfaces, so events published in the
            ' scope reach its lists.
            builder.RegisterInstance(User).As(Of IHandleEvent(Of DisplayConfirmationEvent), IHandleEvent(Of InformationEvent), IHandleEvent(Of ValidationResultsAlertEvent))() _
                .As(Of IHandleEvent(Of BusinessErrorDTOEvent), IHandleEvent(Of AppExceptionEvent), IHandleEvent(Of RangeValidationResultsEvent))()
            Return builder.Build()
        End Function

        ''' <summary>The module's server API (the posting behind the licence check), as its objects join it.</summary>
        Public Function LicensedCashBookAPI() As ICashBookAPI
            ' The module scope is begun before the factory is created, so the objects the factory
            ' makes join this scope.
            Prilelia.Excelerator.IxleVo.ExceleratorBase.BeginModuleScope(AddinScope())
            Factory = New CashBookFactory()
            Factory.GetObject(Of Prilelia.IxleVo.CBReceipts.CBMultiCompanyAPI)("CBMultiCompanyAPI").LicenceCheck = New LicensedCheck()
            ' The API is reached through the object named CashBookAPIProxy, after its licence
            ' check has been swapped.
            Return Factory.GetObject(Of ICashBookAPI)("CashBookAPIProxy")
        End Function

        ''' <summary>Receipts on bank B01 dated 12/03/2026: one a row from row 2, each with one goods line.</summary>
        Public Sub Receipts(ParamArray rows As (Customer As String, Cheque As String, Amount As Double)())
            ' The whole range is cleared first, including batch numbers and references in J and K,
            ' so nothing from a previous test remains.
            Sheet.Range("A2:K5").Value = Nothing
            Sheet.Range("A2").Value = "B01"
            ' Row i goes on sheet row i + 2; the named ranges stop at row 5, so only up to four
            ' receipts fall inside them.
            For i = 0 To rows.Length - 1
                Dim r = (i + 2).ToString()
                Sheet.Range("B" & r).Value = rows(i).Customer
                Sheet.Range("C" & r).Value = rows(i).Cheque
                Sheet.Range("D" & r).Value = New Date(2026, 3, 12)
                Sheet.Range("E" & r).Value = New Date(2026, 3, 12)
                Sheet.Range("F" & r).Value = "100-4000"
                Sheet.Range("G" & r).Value = rows(i).Amount
                Sheet.Range("H" & r).Value = "1"
                Sheet.Range("I" & r).Value = "G"
            Next
        End Sub

        Public Function Cell(address As String) As Object
            ' An empty cell yields Nothing, which the tests check with Assert.Null.
            Return Sheet.Range(address).Value
        End Function
    End Class
End Namespace
