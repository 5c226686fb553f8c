' Runs VAT allocation over every item of a batch that asks for VAT to be calculated. One class
' takes a generic business DTO and casts it to IFinancialBatch; the other receives the batch
' already typed. Both share one injected IVATAllocationService and send each item to it in turn.
' Neither adds a message or returns False, so this step never fails validation.
#Region "Imports"
Imports Prilelia.IxleVo.Finance.Types.Financial
#End Region 'Imports

Namespace Validation.FinancialTransaction.PostItems
    Public Class AllocateVATToDownloadedBatchNew
        Inherits PostBatchValidatorNew

#Region "Properties"
        Public Property VATAllocationService As IVATAllocationService
#End Region 'Properties

        ''' <summary>
        ''' The incoming DTO must implement IFinancialBatch, or the CType cast throws before any
        ''' item is touched.
        ''' </summary>
        Protected Overrides Function InternalValidate(financialBatch As Prilelia.DTO.Base.BusinessDTO) As Boolean
            Dim finBatch As IFinancialBatch = CType(financialBatch, IFinancialBatch)
            If finBatch.CalculateVAT Then
                For Each item As IFinancialTransItem In finBatch.Items
                    ' The service keeps its currency conversion as state, so each item's value is
                    ' set just before that item is processed.
                    Me.VATAllocationService.AccountBaseCurrConv = item.AccountBaseCurrConv
                    Me.VATAllocationService.PopulateVATDetailsFromVATLines(item)
                Next item
            End If
            Return True
        End Function

    End Class

    Public Class AllocateVATToDownloadedBatch
        Inherits PostBatchValidator

#Region "Properties"
        Public Property VATAllocationService As IVATAllocationService
#End Region 'Properties

        ''' <summary>
        ''' Does the same work as the untyped variant, but receives the batch already cast.
        ''' </summary>
        Protected Overrides Function Validate(financialBatch As IFinancialBatch) As Boolean
            If financialBatch.CalculateVAT Then
                For Each item As IFinancialTransItem In financialBatch.Items
                    Me.VATAllocationService.AccountBaseCurrConv = item.AccountBaseCurrConv
                    Me.VATAllocationService.PopulateVATDetailsFromVATLines(item)
                Next item
            End If
            Return True
        End Function

    End Class

End Namespace
