Imports Prilelia.IxleVo.Common.Data
Imports Prilelia.IxleVo.Common.Types
Imports Prilelia.IxleVo.Common.Validation
Imports Prilelia.IxleVo.Finance.Common.Validation
Imports Prilelia.IxleVo.Finance.Common.Data
Imports Prilelia.IxleVo.Finance.Types
Imports Prilelia.IxleVo.Finance.Types.SL.DTO
Imports System.Collections.Generic
Imports Prilelia.IxleVo.Common
Imports Prilelia.IxleVo.Finance.Common.Validation.FinancialTransaction.Item
Namespace Validation.Item

    ''' <summary>
    ''' Fills in the invoice received date for the DA1161 extension.
    ''' </summary>
    Public Class InvoiceHeaderDA1161ExtValidator
        Inherits SEDTOValidatorNew(Of SLInvoiceDTO)


        ''' <summary>
        ''' used to set default setting.
        ''' </summary>
        ''' <remarks></remarks>
        Public Property TodaysDate() As ITodaysDate


        ''' <summary>
        ''' Defaults the invoice received date when the DA1161 extension is active.
        ''' </summary>
        ''' <param name="objectToValidate"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Protected Overrides Function InternalValidate _
            (ByVal objectToValidate As SLInvoiceDTO) As Boolean

            Dim outcome As Boolean = True

            ' The null-conditional gives Nothing for both parameters when InvoiceExtra is missing,
            ' so building the message list never throws.
            MessageParameters = New List(Of String)(New String() {objectToValidate.InvoiceExtra?.PaymentReference, objectToValidate.InvoiceExtra?.InvoiceReceivedDate.ToString})

            'set invoice received date to today's date.
            If ProjectConfig.DA1161 AndAlso objectToValidate.InvoiceExtra IsNot Nothing Then

                ' The date is filled only when DA1161 is on, InvoiceExtra exists and no received
                ' date is set. TodaysDate must be injected for this case.
                If Not objectToValidate.InvoiceExtra.InvoiceReceivedDate.HasValue Then

                    objectToValidate.InvoiceExtra.InvoiceReceivedDate = TodaysDate.FullDate

                End If

            End If

            ' Always returns True; this validator only sets a default.
            Return outcome
        End Function

    End Class

End Namespace
