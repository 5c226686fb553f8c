Imports Prilelia.API.Types.Licence
Imports Prilelia.Sage200.Finance.Server.Types.SalesLedger.TaxSettlementCreditNote
Imports Prilelia.Sage200.Finance.Types.SalesLedger.TaxSettlementCreditNote
Imports Prilelia.Sage200.TaxSettlement.Server
Imports Sage.Accounting.CashBook
Imports Sage.Accounting.SalesLedger
Imports Sage.Accounting.TradeLedger
Imports Tests.Sage200Modules
Imports Xunit

Namespace TaxSettlementServer

    ''' <summary>
    ''' The tax settlement server API as 035's factory joins it (StandardObjectBindings), against
    ''' invoices of the demo company that were paid but for their tax discount.
    ''' </summary>
    <Collection(SageScope.Company)>
    Public Class TaxSettlementTests

        ''' <summary>An invoice of 120 with a tax discount of 0.50 and a receipt of 119.50 allocated to it, as in Sage.</summary>
        Private Shared Function InvoicePaidButForItsTaxDiscount() As String
            ' The reference is "TS" plus the first eight hex digits of a new GUID in upper case,
            ' e.g. "TS1A2B3C4D". Each run therefore posts an invoice that no earlier run left
            ' behind, and the Single lookups by instrument number below find only this one. The
            ' receipt reuses it with "R" appended.
            Dim reference = "TS" & Guid.NewGuid().ToString("N").Substring(0, 8).ToUpperInvariant()
            ' Single throws unless exactly one customer has reference "ABB001", the account that
            ' every sheet in this class names.
            Dim customer = New Customers().Cast(Of Customer)().Single(Function(c) c.Reference = "ABB001")
            Dim invoice = SalesInvoiceInstrumentFactory.Factory.CreateNew()
            invoice.Customer = customer
            invoice.InstrumentNo = reference
            invoice.NetValue = 100D
            invoice.TaxValue = 20D
            invoice.TaxDiscountValue = 0.5D
            ' The invoice ends up with a single tax analysis line whose amount equals its TaxValue
            ' of 20.
            invoice.TaxAnalysisItems.Clear()
            invoice.TaxAnalysisItems.AddNew().TaxAmount = 20D
            invoice.Update()
            Dim receipt = SalesBankReceiptInstrumentFactory.Factory.CreateNew()
            receipt.Customer = customer
            ' The receipt is banked to account "1200"; Single requires exactly one bank with that
            ' reference.
            receipt.Bank = New Banks().Cast(Of Bank)().Single(Function(b) b.Reference = "1200")
            receipt.InstrumentNo = reference & "R"
            receipt.NetValue = 119.5D
            receipt.Update()
            Dim allocation = SalesAllocationAdjustmentFactory.Factory.CreateNew()
            allocation.Trader = customer
            ' The invoice is taken from the debit side and the receipt from the credit side by
            ' their instrument numbers, and 119.50 is allocated on each. Only the invoice's 0.50
            ' tax discount is left open.
            allocation.DebitEntries.Cast(Of TradingAllocationEntryView)().Single(Function(e) e.InstrumentNo = reference).AllocateThisTime = 119.5D
            allocation.CreditEntries.Cast(Of TradingAllocationEntryView)().Single(Function(e) e.InstrumentNo = reference & "R").AllocateThisTime = 119.5D
            allocation.Allocate()
            Return reference
        End Function

        ''' <summary>The sheet: an account row with the credit note's reference, then the invoices to settle.</summary>
        Private Shared Function Sheet(creditReference As String, ParamArray invoices As TaxSettlementDetailDTO()) As TaxSettlementCreditNoteBaseDTO
            Dim batch As New TaxSettlementCreditNoteBaseDTO()
            Dim account As New TaxSettlementAccountDTO With {.Account = "ABB001", .Reference = creditReference, .SourceId = 1}
            For Each invoice In invoices
                invoice.SourceId = account.TaxDiscountDetailsList.Count + 2
                account.TaxDiscountDetailsList.Add(invoice)
            Next
            batch.TraderAllocationList.Add(account)
            Return batch
        End Function

        <Fact>
        Public Sub DownloadedInvoiceIsAutoAllocatedAndSettledByATaxOnlyCreditNote()
            Dim reference = InvoicePaidButForItsTaxDiscount()
            Using container = SageScope.Build(New StandardObjectBindings())
                Dim api = SageScope.Api(Of ITaxSettlementCreditNoteAPI)(container)
                ' Single expects one account row back for "ABB001", and the invoice is then picked
                ' from it by this run's reference.
                Dim downloaded = api.GetOutStandingItems(New List(Of String) From {"ABB001"}, 0).Single().TaxDiscountDetailsList.Single(Function(d) d.Reference = reference)
                ' Outstanding is the 0.50 tax discount that the 119.50 receipt left; Value is the
                ' gross 120.
                Assert.Equal(New Decimal?() {0.5D, 120D}, {downloaded.Outstanding, downloaded.Value})

                Dim batch = Sheet("C" & reference, New TaxSettlementDetailDTO With {.Reference = reference, .AllocateAmount = 0})
                api.AutoAllocate(batch)
                Assert.Equal(0.5D, batch.TraderAllocationList.Single().TaxDiscountDetailsList.Single().AllocateAmount)

                Dim saved = api.Save(batch)

                ' The second argument is the failure message, built from the returned errors.
                Assert.True(saved.ErrorList.Count = 0, SageScope.Errors(saved))
                Dim credit = New PostedSalesAccountEntries().Cast(Of PostedSalesAccountEntry)().Single(Function(e) e.InstrumentNo = "C" & reference)
                ' The credit note is tax only: net 0, tax 0.50, and nothing outstanding once it is
                ' set against the invoice.
                Assert.Equal(New Decimal() {0D, 0.5D, 0D}, {credit.DocumentNetValue, credit.DocumentTaxValue, credit.DocumentOutstandingValue})
                Assert.DoesNotContain(api.GetOutStandingItems(New List(Of String) From {"ABB001"}, 0).Single().TaxDiscountDetailsList, Function(d) d.Reference = reference)
            End Using
        End Sub

        <Fact>
        Public Sub AccountWithoutACreditReferenceOrWithANegativeAmountFailsAndAnUnknownInvoiceIsRefused()
            Using container = SageScope.Build(New StandardObjectBindings())
                Dim api = SageScope.Api(Of ITaxSettlementCreditNoteAPI)(container)

                Dim noReference = api.Save(Sheet(Nothing, New TaxSettlementDetailDTO With {.Reference = "INV1", .AllocateAmount = 1D}))
                Dim negative = api.Save(Sheet("CREF", New TaxSettlementDetailDTO With {.Reference = "INV1", .AllocateAmount = -1D}))

                ' Assert.Equal over a sequence demands exactly this one error, so nothing else may
                ' be reported for the made-up "INV1".
                Assert.Equal({"CreditReferenceRequired:1"}, noReference.ErrorList.Select(Function(e) e.MessageId & ":" & e.SourceId))
                Assert.Equal({"NagativeCreditAllocationNotAllowed"}, negative.ErrorList.Select(Function(e) e.MessageId))
                ' For an unknown invoice, AutoAllocate throws instead of returning errors.
                ' Assert.Throws(Of Exception) requires that exact type, not a subclass.
                Dim ex = Assert.Throws(Of Exception)(Function() api.AutoAllocate(Sheet("CREF", New TaxSettlementDetailDTO With {.Reference = "NOSUCH", .AllocateAmount = 0})))
                Assert.Equal("NOSUCH is not a valid reference", ex.Message)
            End Using
        End Sub

        <Fact>
        Public Sub UnlicensedSaveIsRefused()
            ' With the licence summary marked unlicensed, Save throws; a sheet with no invoices is
            ' enough to reach it.
            Dim licence As New ModuleLicence With {.Summary = New LicenceDataDTO With {.IsLicenced = False}}
            Using container = SageScope.Build(New StandardObjectBindings(), licence)
                Dim api = SageScope.Api(Of ITaxSettlementCreditNoteAPI)(container)

                Dim ex = Assert.Throws(Of LicenceException)(Function() api.Save(Sheet("CREF")))

                Assert.Equal("ES200SRASTPR Error: Product not licenced", ex.Message)
            End Using
        End Sub
    End Class

End Namespace
