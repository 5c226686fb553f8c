Imports System.ServiceModel
Imports Prilelia.IxleVo.Finance.Common
Imports Prilelia.IxleVo.PLInvoice2.Validation

Namespace Global.Prilelia.IxleVo.Finance.Types.PL

    ''' <summary>
    ''' Purchase ledger invoices and credit notes: saved, validated and downloaded as invoice
    ''' batches, with the number providers and validators the API is set up with.
    ''' </summary>
    <ServiceContract([Namespace]:="http://www.prilelia.example/IxleVo")>
    Public Interface IPLInvoiceAPI
        Inherits IInvoiceBaseAPI

        Property InvoiceOurReferenceNextNumber As INextBatchNumber
        Property CreditNoteOurReferenceNextNumber As INextBatchNumber
        Property InvoiceNextNumber As INextBatchNumber
        Property PLInvoiceValidatorsList As PLInvoiceValidatorsList

    End Interface
End Namespace
