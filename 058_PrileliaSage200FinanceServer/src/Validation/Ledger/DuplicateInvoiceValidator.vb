' Warns when a ledger invoice repeats the reference or second reference of an existing transaction
' for the same trader on the same date. InternalValidate keeps the DTO in a field so that
' OnWarningIgnored, run when a warning option is chosen, can mark it as ignored or not. The
' data-access object doing the lookups comes from the derived class.
Imports Prilelia.DTO.Base
Imports Prilelia.Sage200.Finance.Server.LedgerInvoice
Imports Prilelia.Sage200.Finance.Server.Types
Imports Prilelia.Sage200.Server.Types
Imports Prilelia.Sage200.Server.Validation
Imports Sage.Accounting.TradeLedger
Namespace Prilelia.Sage200.Finance.Server.Validation.Ledger
    Public MustInherit Class DuplicateInvoiceValidator
        Inherits DTOWarningValidator(Of LedgerDTO)

        Private _invoiceDto As LedgerDTO

        Protected Overrides Function InternalValidate(ByVal ledgerDTO As LedgerDTO) As Boolean
            _invoiceDto = ledgerDTO
            ' Parameters are captured before the default date below is filled in, so a missing
            ' date does not show that default.
            MessageParameters = New List(Of String) From {ledgerDTO.AccountReference, ledgerDTO.Reference, ledgerDTO.InvoiceDate.ToString(), ledgerDTO.SecondReference}

            Dim valid As Boolean = True

            ' A missing date defaults to today at midnight, written back to the DTO; both checks
            ' compare only the date part.
            If ledgerDTO.InvoiceDate.HasValue = False Then
                Dim currentTime As Date = DateTimeProvider.Now
                ledgerDTO.InvoiceDate = New Date(currentTime.Year, currentTime.Month, currentTime.Day)
            End If

            'build warning options
            Dim warningOptions As New List(Of WarningOption) From {
                New WarningOption("Continue", "Continue to save this Invoice"),
                New WarningOption("Ignore", "Continue but ignore this invoice")}

            ' Both checks cast SageObject to TradingInstrument for the trader key, so the DTO must
            ' already carry an instrument with a trader. Each check can add its own warning, and
            ' either one left unignored makes the result False.
            If ledgerDTO.CheckReferenceInExistingTransactions Then
                'Check if reference exist and warn if it does
                If LedgerInvoiceSDAO.IsTransactionExists(DirectCast(ledgerDTO.SageObject, TradingInstrument).Trader.PrimaryKey.GetDbKey(), ledgerDTO.Reference, ledgerDTO.InvoiceDate.Value.Date) Then
                    If Not IgnoreWarning(ledgerDTO, "TransactionExists", Nothing, warningOptions) Then
                        valid = False
                    End If
                End If
            End If

            If ledgerDTO.CheckSecondReferenceInExistingTransactions Then
                If Not String.IsNullOrWhiteSpace(ledgerDTO.SecondReference) Then
                    'Check if reference exist and warn if it does
                    If LedgerInvoiceSDAO.IsSecondTransactionExists(DirectCast(ledgerDTO.SageObject, TradingInstrument).Trader.PrimaryKey.GetDbKey(), ledgerDTO.SecondReference, ledgerDTO.InvoiceDate.Value.Date) Then
                        If Not IgnoreWarning(ledgerDTO, "SecondReferenceExists", Nothing, warningOptions) Then
                            valid = False
                        End If
                    End If
                End If
            End If

            Return valid
        End Function


        ''' <summary>
        ''' Continue clears IsIgnored and Ignore sets it; any other option leaves the flag
        ''' unchanged.
        ''' </summary>
        Protected Overrides Sub OnWarningIgnored(optionChosen As WarningOption)
            Select Case optionChosen.Id
                Case "Continue"
                    _invoiceDto.IsIgnored = False
                Case "Ignore"
                    _invoiceDto.IsIgnored = True
                Case Else
                    Exit Sub
            End Select
        End Sub

        Protected MustOverride ReadOnly Property LedgerInvoiceSDAO As LedgerInvoiceSDAO

    End Class
End Namespace
