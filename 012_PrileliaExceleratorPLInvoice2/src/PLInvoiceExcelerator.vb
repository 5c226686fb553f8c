Imports Prilelia.DTO.Base.Core
Imports Prilelia.IxleVo.Finance.Types.PL

''' <summary>
''' The PL invoices module on the finance base: a sheet of purchase invoice and credit note batches
''' (PLInvoiceBaseDTO) validated, saved, downloaded for editing and VAT-calculated through the
''' server's PL invoice API.
''' </summary>
Public Class PLInvoiceExcelerator
    Inherits FinanceExceleratorBase(Of PLInvoiceBaseDTO, PLInvoiceBatchDTO, PLInvoiceDTO, PLInvoiceDetailDTO)

    Public Sub New(ByVal plInvoiceAPI As IPLInvoiceAPI)
        MyBase.New(plInvoiceAPI)
    End Sub

    Protected Overrides ReadOnly Property OptionKeyBase As String
        Get
            Return "PLInvoice"
        End Get
    End Property

    Protected Overrides ReadOnly Property ProgramName As String
        Get
            Return "PLInvoiceExcelerator"
        End Get
    End Property

    ''' <summary>The saved batch's number names the workbook saved after the posting.</summary>
    Protected Overrides Function GetReference(ByVal dto As IMainBusinessObject) As String
        Return CType(dto, PLInvoiceBaseDTO).BatchList.Batches.First().BatchNo
    End Function

    Protected Overrides Function SavedMessage(ByVal result As IMainBusinessObject) As String
        Return String.Format("Batch {0} is saved", GetReference(result))
    End Function
End Class
