' Checks a ledger invoice DTO against existing transactions and raises duplicate warnings that the
' caller may accept. InternalValidate first records the message parameters and gives a missing
' invoice date today's date. It then asks the subclass-supplied SDAO whether a transaction with
' the same account and reference, or the same second reference, exists on that day. Each lookup
' runs only when its DTO flag is set. Both lookups always run, and any hit whose warning is not
' ignored makes the result False.
Imports Prilelia.Sage200.Finance.Server.Types
Imports Prilelia.Sage200.Finance.Server.LedgerInvoice
Imports Prilelia.DTO.Base

Namespace Prilelia.Sage200.Finance.Server.Validation.Ledger

    Public MustInherit Class DuplicateInoviceValidator
        Inherits Prilelia.Sage200.Server.Validation.DTOWarningValidator(Of LedgerDTO)

        ''' <summary>
        ''' Subclasses supply this object, and both duplicate lookups go through it.
        ''' </summary>
        Protected MustOverride ReadOnly Property LedgerInvoiceSDAO As LedgerInvoiceSDAO

        Protected Overrides Function InternalValidate(ByVal objectToValidate As LedgerDTO) As Boolean
            With objectToValidate
                ' These parameters are captured before the date is defaulted, so a missing date
                ' appears here as an empty string.
                MessageParameters = (New String() {.AccountReference, .Reference, .InvoiceDate.ToString(), .SecondReference}).ToList()
            End With


            Dim options = New List(Of WarningOption)(New WarningOption() {New WarningOption("Continue", "Continue")})
                Dim returnValue As Boolean = True
                ' The date is built from year, month and day only, so the lookups compare whole
                ' days; the DTO itself is changed, and callers see the defaulted date.
                If Not objectToValidate.InvoiceDate.HasValue Then
                    Dim dt As DateTime = DateTimeProvider.Now
                    objectToValidate.InvoiceDate = New Date(dt.Year, dt.Month, dt.Day)
                End If
                If objectToValidate.CheckReferenceInExistingTransactions Then
                    If LedgerInvoiceSDAO.IsTransactionExists(objectToValidate.AccountReference, objectToValidate.Reference, objectToValidate.InvoiceDate.Value.Date) Then
                        If Not IgnoreWarning(objectToValidate, "TransactionExists", options) Then
                            returnValue = False
                        End If
                    End If
                End If

                ' A blank or whitespace second reference skips this lookup even when the flag is
                ' set.
                If objectToValidate.CheckSecondReferenceInExistingTransactions AndAlso Not String.IsNullOrWhiteSpace(objectToValidate.SecondReference) Then
                    If LedgerInvoiceSDAO.IsSecondTransactionExists(objectToValidate.AccountReference,
                                                                   objectToValidate.SecondReference,
                                                                   objectToValidate.InvoiceDate.Value.Date) Then
                        If Not IgnoreWarning(objectToValidate, "SecondReferenceExists", options) Then
                            returnValue = False
                        End If
                    End If
                End If

                Return returnValue
           
        End Function

    End Class

End Namespace
