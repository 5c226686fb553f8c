Imports Prilelia.API.Common.Licence
Imports Prilelia.DTO.Base
Imports Prilelia.DTO.Base.Core
Imports Prilelia.DTO.Base.Enums
Imports Prilelia.DTO.Base.Models
Imports Prilelia.Sage200.Finance.Server.LedgerInvoice.Allocation
Imports Prilelia.Sage200.Finance.Server.SalesLedger
Imports Prilelia.Sage200.Finance.Server.Types.SalesLedger.TaxSettlementCreditNote
Imports Prilelia.Sage200.Finance.Types
Imports Prilelia.Sage200.Finance.Types.Browse
Imports Prilelia.Sage200.Finance.Types.SalesLedger.TaxSettlementCreditNote
Imports Prilelia.Sage200.SalesLedgerAllocation.Server
Imports Prilelia.Sage200.Server.Core
Imports Prilelia.Sage200.TaxSettlement.Server.Validation
Imports Sage.Accounting.SalesLedger
Imports Sage.Accounting.TradeLedger
Imports Sage.ObjectStore

Namespace Global.Prilelia.Sage200.TaxSettlement.Server

    ''' <summary>
    ''' Tax settlement credit notes: lists a customer's invoices that are paid but for their tax
    ''' discount, fills in the amounts to settle, and on save posts a tax-only credit note for each
    ''' account and allocates it against those invoices.
    ''' </summary>
    Public Class TaxSettlementCreditNoteServerAPI
        Inherits LedgerAllocationServerAPIBase
        Implements ITaxSettlementCreditNoteAPI

        ''' <summary>
        ''' _customerDAO finds customers by reference for the outstanding-item lists. The validator
        ''' group checks and posts the credit notes. The auto-allocation group fills in the detail
        ''' amounts.
        ''' </summary>
        Private ReadOnly _customerDAO As ICustomerDAO
        Private ReadOnly _taxSettlementValidatorGroup As TaxSettlementValidatorGroup
        Private ReadOnly _autoAllocationGroup As AutoAllocationGroup

        Public Sub New(apiServiceAggregate As IAPIServiceAggregate, ledgerAllocationSDAO As ISalesLedgerAllocationSDAO, customerDAO As ICustomerDAO,
                       taxSettlementValidatorGroup As TaxSettlementValidatorGroup, autoAllocationGroup As AutoAllocationGroup)
            ' The base class needs the concrete LedgerAllocationSDAO. If the injected
            ' ISalesLedgerAllocationSDAO is any other implementation, CType throws.
            MyBase.New(apiServiceAggregate, CType(ledgerAllocationSDAO, LedgerAllocationSDAO))
            _customerDAO = customerDAO
            _taxSettlementValidatorGroup = taxSettlementValidatorGroup
            _autoAllocationGroup = autoAllocationGroup
        End Sub

        Protected Overrides ReadOnly Property CurrentModule As ModuleTypeEnum
            Get
                ' This value is passed to every validation and save event this class raises.
                Return ModuleTypeEnum.TaxSettlementCreditNote
            End Get
        End Property

        ''' <summary>The credit notes are allocations of the sales ledger, licensed with it.</summary>
        Protected Overrides Function LicenceServiceFactory() As LicenceService
            Return InternalLicenceServiceFactory(Of SalesLedgerAllocationExLicence, SalesLedgerAllocationLicence)()
        End Function

        ''' <summary>
        ''' Saving is validation in Save mode. The commit, or its absence, happens inside
        ''' InternalValidate, and the same DTO is returned carrying its messages.
        ''' </summary>
        Public Overrides Function InternalSave(batchDTO As MainBusinessDTO) As MainBusinessDTO
            InternalValidate(batchDTO, ValidationMode.Save)
            Return batchDTO
        End Function

        ''' <summary>
        ''' The credit notes are posted while the accounts are validated, so everything runs in one
        ''' transaction that is kept only when a save allocates them all.
        ''' </summary>
        Protected Overrides Function InternalValidate(batchDTO As MainBusinessDTO, validationMode As ValidationMode) As MainBusinessDTO
            RegisterInstancesAndReset()
            ' The group reads this mode while it validates, so it must be set before Validate is
            ' called.
            _taxSettlementValidatorGroup.ValidationMode = validationMode
            Using transaction As New PersistentObjectTransaction()
                ' If a start-event handler returns False, the batch is returned without being
                ' validated. No commit is made.
                If Not RaiseValidationStartEvent(CurrentModule, batchDTO) Then Return batchDTO
                Dim valid = _taxSettlementValidatorGroup.Validate(batchDTO)
                RaiseValidationEndEvent(CurrentModule, batchDTO)
                ' In Validate mode, or when the batch is invalid, the save events never fire and
                ' the transaction is not committed.
                If valid AndAlso validationMode = ValidationMode.Save Then
                    If Not RaiseSaveStartEvent(CurrentModule, batchDTO) Then Return batchDTO
                    ' The batch must be a TaxSettlementCreditNoteBaseDTO, or CType throws. An
                    ' account whose SageAllocationObject is Nothing is skipped.
                    For Each account In CType(batchDTO, TaxSettlementCreditNoteBaseDTO).TraderAllocationList
                        If account.SageAllocationObject IsNot Nothing Then CType(account.SageAllocationObject, TradingAllocationAdjustment).Allocate()
                    Next
                    ' Commit runs only after every allocation has completed. If Allocate throws,
                    ' the commit is never reached.
                    transaction.Commit()
                    RaiseSaveEndEvent(CurrentModule, batchDTO)
                End If
            End Using
            Return batchDTO
        End Function

        ''' <summary>Sets each detail left at zero to its invoice's tax discount.</summary>
        Public Overrides Function AutoAllocate(itemToAllocate As IMainBusinessObject) As IMainBusinessObject Implements ILedgerAllocationAPIBase.AutoAllocate
            RegisterInstancesAndReset()
            ' The item must be a BusinessDTO, or the cast throws. The DTO is changed in place and
            ' returned as the same object.
            _autoAllocationGroup.Validate(CType(itemToAllocate, BusinessDTO))
            Return itemToAllocate
        End Function

        Public Function GetOutStandingItems(customers As List(Of String), tolerance As Double) As List(Of TaxSettlementAccountDTO) Implements ITaxSettlementCreditNoteAPI.GetOutStandingItems
            ' Each customer gets its own args with the same tolerance. An unknown customer throws
            ' and ends the whole list.
            Return customers.Select(Function(c) GetOutStandingItems(New TaxSettlementOutstandingItemsDSArgs(c, tolerance, Nothing))).ToList()
        End Function

        ''' <summary>
        ''' The account's invoices that carry a tax discount and whose outstanding value is that
        ''' discount, give or take the tolerance.
        ''' </summary>
        Public Function GetOutStandingItems(dataArgs As BrowseGetDataArgs) As TaxSettlementAccountDTO Implements ITaxSettlementCreditNoteAPI.GetOutStandingItems
            RegisterInstancesAndReset()
            Dim args = CType(dataArgs, TaxSettlementOutstandingItemsDSArgs)
            Dim customer = _customerDAO.GetCustomerData(args.Account)
            If customer Is Nothing Then Throw New Exception($"Invalid customer '{args.Account}'")
            Dim result As New TaxSettlementAccountDTO With {.Account = customer.Reference, .Name = customer.Name, .ShortName = customer.ShortName}
            ' This new adjustment is used only to list the customer's debit entries. It is
            ' disposed at End Using, and nothing is allocated here.
            Using allocation = SalesAllocationAdjustmentFactory.Factory.CreateNew()
                allocation.Trader = customer
                For Each entry As TradingAllocationEntryView In allocation.DebitEntries
                    ' An entry is kept only if its tax discount is positive. For example, a
                    ' discount of 10 with 10.02 outstanding and a tolerance of 0.05 gives a gap of
                    ' 0.02, which is kept. An entry with 110 outstanding is left out.
                    If entry.DocumentTaxDiscountValue > 0 AndAlso Math.Abs(entry.DocumentOutstandingValue - entry.DocumentTaxDiscountValue) <= CDec(args.Tolerance) Then
                        result.TaxDiscountDetailsList.Add(New TaxSettlementDetailDTO With {
                            .Type = entry.EntryTypeString, .Reference = entry.InstrumentNo, .SecondReference = entry.SecondReferenceNo,
                            .TransactionDate = entry.InstrumentDate, .DueDate = entry.DueDate, .Value = entry.DocumentGrossValue,
                            .Outstanding = entry.DocumentOutstandingValue, .TaxDiscountAmount = CDbl(entry.DocumentTaxDiscountValue)})
                    End If
                Next
            End Using
            ' The account's name details are returned even when no entry matched.
            Return result
        End Function
    End Class

End Namespace
