' Applies the DA0904 header checks to a purchase invoice's extra data when that project option is
' on. A payment reference is refused when the PLPAYREF setting is NO, and at least one of payment
' reference or item number must be present. It also defaults a missing received date. Failures
' clear the result instead of returning early, so one call can add both messages.
Imports Prilelia.IxleVo.Common
Imports Prilelia.IxleVo.Common.Data
Imports Prilelia.IxleVo.Finance.Types
Imports Prilelia.IxleVo.Finance.Types.PL

Namespace Validation.Item

    ''' <summary>
    ''' Validate the DA0904 item extension values at invoice header level
    ''' </summary>    
    Public Class InvoiceHeaderDA0904ExtValidator
        Inherits SEDTOValidatorNew(Of PLInvoiceDTO)

        'Inject
        Private _TodaysDate As ITodaysDate

        Public Property TodaysDate As ITodaysDate
            Get
                Return _TodaysDate
            End Get
            Set(value As ITodaysDate)
                _TodaysDate = value
            End Set
        End Property

        Protected Overrides Function InternalValidate(objectToValidate As PLInvoiceDTO) As Boolean
            Try
                ' The parameter is the received date as text, or empty when there is no extra
                ' data. It is taken before the date is defaulted below, so a missing date shows as
                ' empty.
                Me.MessageParameters = New List(Of String)(New String() {If(objectToValidate.InvoiceExtra Is Nothing, String.Empty, objectToValidate.InvoiceExtra.InvoiceReceivedDate.ToString())})

                Dim result As Boolean = True

                ' Check if da0904 is on
                If Me.ProjectConfig.DA0904 Then
                    ' Invoice Header - Validation

                    With objectToValidate
                        ' Without extra data none of the checks run and the result stays True.
                        If Not objectToValidate.InvoiceExtra Is Nothing Then

                            'Check whether payref allowed or not
                            If Not String.IsNullOrWhiteSpace(.InvoiceExtra.PaymentReference) AndAlso _
                                Me.SageConfig.GetString("PLPAYREF") = "NO" Then
                                Me.AddMessage("InvoiceHeaderDA0904ExtValidator.PaymentReferenceNotAllowed")
                                result = False
                            End If

                            'Check Payment Ref and ItemNumber empty or have values
                            If String.IsNullOrWhiteSpace(.InvoiceExtra.PaymentReference) AndAlso _
                                String.IsNullOrWhiteSpace(objectToValidate.ItemNo) Then
                                ' This fails only when both the payment reference and the item
                                ' number are blank or whitespace.
                                Me.AddMessage("InvoiceHeaderDA0904ExtValidator.PayrefMissing")
                                result = False
                            End If

                            'Default if null
                            If Not .InvoiceExtra.InvoiceReceivedDate.HasValue Then
                                ' Sets the received date from the system date even when a check
                                ' above has already failed.
                                .InvoiceExtra.InvoiceReceivedDate = Today
                            End If
                        End If
                    End With
                End If

                Return result
            Catch ex As Exception
                ' The Catch only rethrows, so the caller sees the original exception.
                Throw
            End Try
        End Function

    End Class

End Namespace
