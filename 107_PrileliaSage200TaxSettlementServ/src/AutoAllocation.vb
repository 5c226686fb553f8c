' Fills in tax discount amounts that the caller left at zero or below. For each trader allocation
' in the request, it builds a temporary sales allocation adjustment for that customer so it can
' read the customer's debit entries. Each such detail then takes the tax discount value of the
' debit entry whose instrument number matches its reference. A blank account, an unknown customer
' or an unmatched reference throws instead of adding a message. The adjustment is disposed after
' each trader, so only the updated detail amounts remain.
Imports Prilelia.API.Common.Validation
Imports Prilelia.API.Types
Imports Prilelia.Sage200.Server.Validation
Imports Prilelia.Sage200.Server.Validation.Results
Imports Sage.Accounting.SystemManager
Imports Sage.Common.DataAccess
Imports Sage.Accounting.SalesLedger
Imports Sage.Accounting.TradeLedger
Imports Sage.Accounting.Common
Imports Sage.Common.Syntax
Imports Sage.ObjectStore

Public Class AutoAllocation
    Inherits Prilelia.Sage200.Server.Validation.DTOValidatorBase(Of Prilelia.Sage200.Finance.Server.Types.SalesLedger.TaxSettlementCreditNote.TaxSettlementCreditNoteBaseDTO)

    ''' <summary>
    ''' Customer lookup used to turn each trader's account code into a customer; it is set once in
    ''' the constructor and cannot be null.
    ''' </summary>
    Private _customerDAO As Sage200.Finance.Server.SalesLedger.ICustomerDAO

    Public Sub New(customerDAO As Sage200.Finance.Server.SalesLedger.ICustomerDAO)
        If customerDAO Is Nothing Then
            Throw New ArgumentNullException("customerDAO")
        End If

        _customerDAO = customerDAO
    End Sub

    Protected Overrides Function InternalValidate(baseDto As Sage200.Finance.Server.Types.SalesLedger.TaxSettlementCreditNote.TaxSettlementCreditNoteBaseDTO) As Boolean

        For Each taxSettlementCreditNoteDTO In baseDto.TraderAllocationList

            Dim allocation As TradingAllocationAdjustment = Nothing
            Try
                If String.IsNullOrWhiteSpace(taxSettlementCreditNoteDTO.Account) Then
                    Throw New Exception("Account code is required.")
                End If

                ' A new adjustment is made for each trader, and its debit entries are read only
                ' after Trader is assigned below.
                allocation = SalesAllocationAdjustmentFactory.Factory.CreateNew()

                ' Get Customer data
                Dim trader As Customer = _customerDAO.GetCustomerData(taxSettlementCreditNoteDTO.Account)

                If trader Is Nothing Then
                    Throw New Exception($"Invalid customer '{taxSettlementCreditNoteDTO.Account}'")
                End If

                allocation.Trader = trader
                For Each detail As Sage200.Finance.Server.Types.SalesLedger.TaxSettlementCreditNote.TaxSettlementDetailDTO In taxSettlementCreditNoteDTO.AllocationDetails
                    If detail.AllocateAmount.HasValue() Then
                        ' Only zero or negative amounts are filled in; a positive amount the
                        ' caller entered is left as it is. For example, 0 or -1 becomes the
                        ' matching entry's tax discount value.
                        If detail.AllocateAmount.Value <= 0 Then
                            Dim found As Boolean = False
                            For Each debitEntry As TradingAllocationEntryView In allocation.DebitEntries
                                ' found is set on the reference match alone, so a matching entry
                                ' that is already allocated, queried or carries status flag 8
                                ' raises no error; the detail just keeps its own amount.
                                If debitEntry.DocumentTaxDiscountValue > 0 AndAlso debitEntry.InstrumentNo = detail.Reference Then
                                    found = True
                                    If debitEntry.AllocateThisTime = 0 AndAlso Not debitEntry.IsQueried AndAlso Not debitEntry.Status.HasFlag(CType(8, ObjectStatusFlags)) Then
                                        detail.AllocateAmount = debitEntry.DocumentTaxDiscountValue
                                        ' Marking the entry stops a second detail with the same
                                        ' reference from taking it again within this trader's
                                        ' adjustment.
                                        debitEntry.AllocateThisTime = detail.AllocateAmount.Value
                                        Exit For
                                    End If
                                End If
                            Next

                            If (Not found) Then
                                Throw New Exception($"{detail.Reference} is not a valid reference")
                            End If
                        End If
                    End If
                Next
            Finally
                ' The adjustment is disposed here even when a check above throws, so it never
                ' outlives the current trader.
                If allocation IsNot Nothing Then
                    allocation.Dispose()
                    allocation = Nothing
                End If
            End Try
        Next


        ' Any failure leaves this method by an exception, so reaching this line always means True.
        Return True
    End Function


End Class
