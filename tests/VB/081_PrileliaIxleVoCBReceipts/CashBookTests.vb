Imports Prilelia.IxleVo.CBReceipts
Imports Prilelia.IxleVo.Finance.Types.CB.DTO
Imports Prilelia.IxleVo.Finance.Types.Financial
Imports Xunit

Namespace IxleVoCashBook

    <Collection("IxleVo company")>
    Public Class CashBookTests
        Implements IClassFixture(Of CashBookCompany)

        Private ReadOnly _company As CashBookCompany

        Public Sub New(company As CashBookCompany)
            _company = company
            ' xUnit builds the class for every test, so the flag that the unlicensed test clears
            ' is set again before each of the other tests that share the fixture.
            _company.Licence.Summary.IsLicenced = True
        End Sub

        ''' <summary>A batch of the sheet on one bank: a receipt or payment on row 1, its line on row 2.</summary>
        Private Shared Function Batch(ledger As ModuleLedgerEnum, bank As String, account As String, cheque As String, dated As Date, amount As Double, Optional paymentType As String = Nothing) As CBReceiptsBaseDTO
            ' Builds one batch with one item dated and effective on the same day and one goods
            ' line on nominal 100-4000 with VAT code 1. Each test then changes only the field it
            ' is about.
            Dim base As New CBReceiptsBaseDTO()
            Dim cashBatch As New CBBatchDTO With {.Account = bank, .ModuleLedger = ledger, .PaymentType = paymentType}
            base.BatchList.Add(cashBatch)
            ' CreateItem and CreateDetail return base types, hence the casts. The later reads
            ' through BatchList, CBItemDTOList and Details rely on these calls attaching the new
            ' item and line to their parents.
            Dim item = DirectCast(cashBatch.CreateItem(), CBItemDTO)
            item.Account = account
            item.ItemNo = cheque
            item.Dated = dated
            item.EffectiveDate = dated
            item.SourceId = 1
            Dim detail = DirectCast(item.CreateDetail(), CBDetailDTO)
            detail.NominalCode = "100-4000"
            detail.TransactionValue = amount
            detail.VATCode = "1"
            detail.GoodsVATIndicator = "G"
            detail.SourceId = 2
            Return base
        End Function

        <Fact>
        Public Sub ReceiptBatchIsSavedAndDownloaded()
            Dim api = _company.GetObject(Of CBReceiptsAPI)("CBReceiptsAPI")
            Dim base = Batch(ModuleLedgerEnum.SL, "B01", "C001", "CHQ100", New Date(2026, 3, 12), 120)
            ' Save writes the batch number back onto the DTO it was given, so the number is read
            ' from base after the call and then used to download the same batch.
            Assert.Empty(api.Save(base).ErrorList)
            Dim number = base.BatchList(0).BatchNo
            Assert.Equal("00000011", number)

            Dim back = DirectCast(api.GetDataforDownload(number), CBBatchDTO)
            Assert.Equal(ModuleLedgerEnum.SL, back.ModuleLedger)
            Dim receipt = Assert.Single(back.CBItemDTOList)
            Assert.Equal("CHQ100", receipt.ItemNo.Trim())
            Assert.Equal(120.0, receipt.Details.Sum(Function(d) d.TransactionValue.Value))

            ' A receipt given by a one-digit period and its year gets the two-digit period.
            Dim byPeriod = Batch(ModuleLedgerEnum.SL, "B01", "C001", "CHQ101", New Date(2026, 3, 12), 50)
            Dim item = byPeriod.BatchList(0).CBItemDTOList(0)
            ' With the effective date cleared, validation has to work from period 3 and year 26.
            ' It pads the period to 03 in place on the item.
            item.EffectiveDate = Nothing : item.TransPeriod = "3" : item.TransYear = "26"
            Assert.Empty(api.Validate(byPeriod).Select(Function(e) e.SourceId & " " & e.MessageId))
            Assert.Equal("03", item.TransPeriod)
        End Sub

        <Fact>
        Public Sub AReceiptWhoseTotalHoldsItsVATPasses()
            ' As a receipt downloads: Total 120 holding Total VAT 20, a goods line of 100 and a VAT line of 20.
            Dim base = Batch(ModuleLedgerEnum.SL, "B01", "C001", "CHQ110", New Date(2026, 3, 12), 100)
            Dim receipt = base.BatchList(0).CBItemDTOList(0)
            receipt.UserItemTotal = 120
            receipt.UserItemVATTotal = 20
            Dim vat = DirectCast(receipt.CreateDetail(), CBDetailDTO)
            vat.NominalCode = "100-2200" : vat.TransactionValue = 20 : vat.VATCode = "1" : vat.GoodsVATIndicator = "V" : vat.SourceId = 3
            Assert.Empty(_company.GetObject(Of CBReceiptsAPI)("CBReceiptsAPI").Validate(base).Select(Function(e) e.MessageId))
        End Sub

        <Fact>
        Public Sub PaymentBatchIsSavedAsAPayment()
            Dim api = _company.GetObject(Of CBPaymentsAPI)("CBPaymentsAPI")
            ' The payment is built with ledger CB and payment type C. After download its ledger
            ' reads PL, which FinanceTypesTests shows is the same enum value as CB.
            Dim base = Batch(ModuleLedgerEnum.CB, "B01", "S001", "CHQ200", New Date(2026, 3, 12), 75, "C")
            Assert.Empty(api.Save(base).ErrorList)
            Dim number = base.BatchList(0).BatchNo
            Assert.Equal("00000021", number)
            Assert.Equal(ModuleLedgerEnum.PL, DirectCast(api.GetDataforDownload(number), CBBatchDTO).ModuleLedger)
        End Sub

        <Fact>
        Public Sub BadBatchesComeBackPerRow()
            Dim api = _company.GetObject(Of CBReceiptsAPI)("CBReceiptsAPI")
            ' Each case breaks one field of an otherwise valid batch: bank B99, customer C999, or
            ' a payment with no payment type.
            Dim unknownBank = api.Validate(Batch(ModuleLedgerEnum.SL, "B99", "C001", "CHQ300", New Date(2026, 3, 12), 10))
            Assert.Contains(unknownBank, Function(e) e.MessageId = "BankValidatorInvalidBankCode")

            Dim unknownCustomer = api.Validate(Batch(ModuleLedgerEnum.SL, "B01", "C999", "CHQ301", New Date(2026, 3, 12), 10))
            Assert.NotEmpty(unknownCustomer)
            ' Every message about the unknown customer must be the customer error and must point
            ' at the item on row 1, not at its line.
            Assert.All(unknownCustomer, Sub(e)
                                            Assert.Equal("ValidCustomerInvalidCustomer", e.MessageId)
                                            Assert.Equal(1, e.SourceId)
                                        End Sub)

            Dim noPaymentType = _company.GetObject(Of CBPaymentsAPI)("CBPaymentsAPI").Validate(Batch(ModuleLedgerEnum.CB, "B01", "S001", "CHQ302", New Date(2026, 3, 12), 10))
            Assert.Contains(noPaymentType, Function(e) e.MessageId = "BatchValidatorMissingPayType")
        End Sub

        <Fact>
        Public Sub UnlicensedSaveIsRefused()
            _company.Licence.Summary.IsLicenced = False
            Dim base = Batch(ModuleLedgerEnum.SL, "B01", "C001", "CHQ400", New Date(2026, 3, 12), 10)
            Assert.ThrowsAny(Of Exception)(Sub() _company.GetObject(Of CBReceiptsAPI)("CBReceiptsAPI").Save(base))
            ' The refused save must leave the batch number blank. The constructor turns the
            ' licence back on before the next test.
            Assert.True(String.IsNullOrWhiteSpace(base.BatchList(0).BatchNo))
        End Sub
    End Class
End Namespace
