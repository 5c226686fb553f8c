' Checks the final allocation of one tax settlement account entry against the Sage trading
' allocation adjustment attached to its DTO. InternalValidate first rejects a reference found on
' more than one credit entry of type 5, unless that warning is ignored. It then writes the rounded
' AllocateThisTime into the credit entry matching the credit note and runs the adjustment's
' Validate. The nested handler listens to the adjustment's Warnings event during that call,
' answers the two balancing warnings through IgnoreWarning, and records whether they were
' accepted. Any exception becomes a message and a false result.
Imports Prilelia.Sage200.Finance.Server.Types.LedgerInvoice.Allocation
Imports Prilelia.Sage200.Finance.Server.Types.SalesLedger.TaxSettlementCreditNote
Imports Prilelia.Sage200.Server.Types
Imports Prilelia.Sage200.Server.Validation
Imports Sage.Accounting
Imports Sage.Accounting.SalesLedger
Imports Sage.Accounting.TradeLedger

Public Class TaxSettlementFinalAllocation
    Inherits DTOWarningValidator(Of TaxSettlementAccountDTO)

    Sub New(ByVal validatorServiceAggregate As IValidatorServiceAggregate)
        MyBase.New(validatorServiceAggregate)
    End Sub

    Protected Overrides Function InternalValidate(ByVal objectToValidate As TaxSettlementAccountDTO) As Boolean
        ' Set before any check so that every message added later, including those from the
        ' handler, carries the reference and account.
        MessageParameters = {objectToValidate.Reference, objectToValidate.Account}.ToList()

        ' Without a Sage credit note object there is nothing to allocate, so the entry passes.
        If objectToValidate.SageObject Is Nothing Then
            Return True
        End If

        ' The cast is outside the Try, so an allocation object of another type throws to the
        ' caller instead of becoming a message.
        Dim tradingAllocationAdjustment = CType(objectToValidate.SageAllocationObject, Sage.Accounting.TradeLedger.TradingAllocationAdjustment)

        Dim salesCreditNoteInstrument As SalesCreditNoteInstrument = CType(objectToValidate.SageObject, SalesCreditNoteInstrument)


        ' Runs before any entry is changed, so a rejected duplicate leaves the adjustment
        ' untouched.
        If IsDuplicateCreditEntryExist(objectToValidate, tradingAllocationAdjustment.CreditEntries) Then
            Return False
        End If

        objectToValidate.SageAllocationObject = tradingAllocationAdjustment

        'set the AllocateThisTime for the entry
        For Each entry As TradingAllocationEntryView In tradingAllocationAdjustment.CreditEntries
            ' Only the first credit entry whose posted transaction ID matches is updated; when
            ' none matches, no amount is set and Validate still runs.
            If IsEqualReference(entry, salesCreditNoteInstrument) Then
                ' Math.Round on a Decimal uses banker's rounding here, so 12.345 becomes 12.34 and
                ' 12.355 becomes 12.36.
                entry.AllocateThisTime = Math.Round(CDec(objectToValidate.AllocateThisTime.Value), 2)
                Exit For
            End If
        Next

        ' The handler must subscribe before Validate raises warnings, and Using detaches it even
        ' when Validate throws.
        Using handler = New SageAllocationHandler(objectToValidate, Me, tradingAllocationAdjustment)
            Try
                tradingAllocationAdjustment.Validate()
                ' False if any balancing warning was declined or the handler caught an exception.
                Return handler.GetResult()
            Catch ex As Exception
                AddMessage(ex.Message)
                Return False
            End Try
        End Using
    End Function

    Protected Function IsEqualReference(ByVal entry As SalesAllocationEntryView, ByVal instrument As SalesCreditNoteInstrument) As Boolean
        ' Compares the string forms of the two IDs.
        Return instrument.ActualPostedAccountEntryID.ToString().Equals(entry.SLPostedCustomerTranID.ToString())
    End Function

    ''' <summary>
    ''' Returns True only when a second matching entry is found and the duplicate warning is not
    ''' ignored. With three matches, the decision is made at the second match.
    ''' </summary>
    Private Function IsDuplicateCreditEntryExist(ByVal traderDto As TaxSettlementAccountDTO, ByVal creditEntries As TradingAllocationEntryViews) As Boolean
        Dim tradesReferenceFound = False
        For Each creditEntry As TradingAllocationEntryView In creditEntries
            ' Only entries of type 5 whose instrument number equals the DTO reference count toward
            ' a duplicate.
            If creditEntry.InstrumentNo = traderDto.Reference AndAlso creditEntry.EntryType = CType(5, TradingAccountEntryTypeEnum) Then
                If Not tradesReferenceFound Then
                    tradesReferenceFound = True
                Else
                    ' Either answer ends the scan, so matches after the second are never looked
                    ' at.
                    Return Not IgnoreWarning(traderDto, "DuplicateReferenceExists")
                End If
            End If
        Next

        Return False
    End Function

    Private NotInheritable Class SageAllocationHandler
        Implements IDisposable

        Private _objectToValidate As TraderAllocationBaseDTO
        Private _validator As TaxSettlementFinalAllocation
        Private _tradingAllocationAdjustment As TradingAllocationAdjustment
        Private _result As Boolean
        Private _disposedValue As Boolean

        Public Sub New(ByVal objectToValidate As TraderAllocationBaseDTO, ByVal validator As TaxSettlementFinalAllocation, ByVal tradingAllocationAdjustment As TradingAllocationAdjustment)
            _objectToValidate = objectToValidate
            _validator = validator
            _tradingAllocationAdjustment = tradingAllocationAdjustment
            ' Starts as success; only a declined warning or a caught exception sets it to False.
            _result = True
            AddHandler _tradingAllocationAdjustment.Warnings, AddressOf AllocationsAdjustmentWarningsHandler
        End Sub

        Public Function GetResult() As Boolean
            Return _result
        End Function

        Public Sub AllocationsAdjustmentWarningsHandler(ByVal sender As Object, ByVal args As Sage.Common.DataAccess.WarningArgs)
            Try

                ' Warnings carrying other exception types are ignored and leave the result
                ' unchanged.
                If TypeOf args.ExceptionFailureIndicator.FailureException Is Sage.Accounting.Exceptions.SageAccountingException Then
                    Dim exception As Sage.Accounting.Exceptions.SageAccountingException = CType(args.ExceptionFailureIndicator.FailureException, Sage.Accounting.Exceptions.SageAccountingException)
                    If TypeOf exception Is Sage.Accounting.Exceptions.Ex10279Exception Then
                        Dim options As New List(Of Prilelia.DTO.Base.WarningOption)({
        New Prilelia.DTO.Base.WarningOption("Yes", "Yes")
    })

                        ' Accepting the single "Yes" option calls ReduceCreditAllocations on the
                        ' helper; declining fails the validation.
                        If _validator.IgnoreWarning(_objectToValidate, "NotBalancedReduceCreditTotal", options) Then
                            _tradingAllocationAdjustment.TradingAllocationAdjustmentHelper.ReduceCreditAllocations()
                        Else
                            _result = False
                        End If
                    ElseIf TypeOf exception Is Sage.Accounting.Exceptions.Ex10280Exception Then
                        Dim options = New List(Of Prilelia.DTO.Base.WarningOption)({
        New Prilelia.DTO.Base.WarningOption("Yes", "Yes")
    })

                        ' Placeholder {0} is the reference, {1} the base credit total and {2} the
                        ' debit total, so credit 100 and debit 90 read "Total Credit:100   Total
                        ' Debit: 90 The allocation for ...".
                        Dim message = String.Format("Total Credit:{1}   Total Debit: {2} The allocation for {0} does not balance. Do you wish to write the discrepancy off as a discount?",
                                  _objectToValidate.Reference,
                                  _tradingAllocationAdjustment.BaseCreditAllocateThisTimeTotal,
                                  _tradingAllocationAdjustment.DebitAllocateThisTimeTotal
                            )

                        ' Accepting writes the difference off through a generated discount
                        ' instrument; declining fails the validation.
                        If _validator.IgnoreWarning(_objectToValidate, message, options) Then
                            _tradingAllocationAdjustment.GenerateDiscountInstrument()
                        Else
                            _result = False
                        End If
                    End If
                End If
            Catch ex As Exception
                ' Exceptions are recorded here rather than rethrown into the Validate call that
                ' raised the warning.
                _validator.AddMessage(ex.Message)
                _result = False
            End Try

        End Sub

        Private Sub Dispose(ByVal disposing As Boolean)
            If Not _disposedValue Then
                If disposing Then
                    ' The handler is detached only on the first explicit Dispose; later calls do
                    ' nothing.
                    RemoveHandler _tradingAllocationAdjustment.Warnings, AddressOf AllocationsAdjustmentWarningsHandler
                End If
            End If
            _disposedValue = True
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            Dispose(True)
        End Sub
    End Class
End Class
