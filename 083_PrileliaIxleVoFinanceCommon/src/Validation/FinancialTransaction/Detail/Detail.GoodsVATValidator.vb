Imports Prilelia.IxleVo.Finance.Types.Financial
Imports Prilelia.IxleVo.Finance.Types.CE

Namespace Validation.FinancialTransaction.Detail

    ''' <summary>
    ''' Validates a detail's goods/VAT indicator through the DTO-based entry point, accepting only G
    ''' or V once a blank value is defaulted.
    ''' </summary>
    Public Class GoodsVATValidatorNew

        Inherits DetailValidatorNew

        Protected Overrides Function InternalValidate(ByVal tranDetails As Prilelia.DTO.Base.BusinessDTO) As Boolean
            ' DirectCast throws if the DTO does not implement IFinancialTransDetail, so callers
            ' must pass a financial transaction detail.
            Dim transDetail_ = DirectCast(tranDetails, IFinancialTransDetail)

            ' A blank or whitespace-only indicator defaults to "G" (goods) and passes.
            If String.IsNullOrWhiteSpace(transDetail_.GoodsVATIndicator) Then
                transDetail_.GoodsVATIndicator = "G"
                Return True

            ElseIf transDetail_.GoodsVATIndicator <> "G" And transDetail_.GoodsVATIndicator <> "V" Then
                ' The rejected value itself goes into the message, for example "X" or a padded "
                ' G".
                AddMessage("InvalidGoodsVATIndicator", transDetail_.GoodsVATIndicator)
                Return False
            End If

            transDetail_ = Nothing

            Return True
        End Function

    End Class


    ''' <summary>
    ''' Same check for callers that already hold an IFinancialTransDetail, so no cast is needed.
    ''' </summary>
    Public Class GoodsVATValidator

        Inherits DetailValidator

        Protected Overrides Function Validate(ByVal cbDetail As IFinancialTransDetail) As Boolean
            With cbDetail
                ' Same defaulting as GoodsVATValidatorNew. Here the message receives the property
                ' name, not the value.
                If String.IsNullOrWhiteSpace(.GoodsVATIndicator) Then
                    .GoodsVATIndicator = "G"
                    Return True

                ' Only exactly G or V passes; And does not short-circuit, so both comparisons
                ' always run.
                ElseIf .GoodsVATIndicator <> "G" And .GoodsVATIndicator <> "V" Then
                    AddMessage("InvalidGoodsVATIndicator", "GoodsVATIndicator")
                    Return False
                End If
            End With
            Return True
        End Function

    End Class

End Namespace
