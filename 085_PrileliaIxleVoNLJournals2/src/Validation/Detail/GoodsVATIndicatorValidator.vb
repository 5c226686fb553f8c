Imports Prilelia.API.Common
Imports Prilelia.IxleVo.Common.Types.Interfaces
Imports Prilelia.IxleVo.Finance.Types.GL

Namespace Validation.Detail
''' <summary>
''' Checks one journal detail's goods/VAT indicator against the NLVATLINES setting and the detail's
''' VAT code.
''' </summary>
Public Class GoodsVATIndicatorValidator
    Inherits JournalDetailValidator

    ''' <summary>
    ''' Returns False after recording one message at the first rule that fails. An indicator that is
    ''' only whitespace counts as blank.
    ''' </summary>
    Protected Overrides Function InternalValidate(nlDetail As NLJournalDetailDTO) As Boolean

        With nlDetail
            ' With NLVATLINES off, any indicator is rejected. With it on, an indicator is allowed
            ' only alongside a VAT code. A blank indicator always passes.
            If SageConfig.GetBool("NLVATLINES", False) Then
                ' With a VAT code present, the indicator must be exactly G, V or I. The comparison
                ' is case-sensitive, so "g" fails and the supplied value goes into the message.
                If Not String.IsNullOrWhiteSpace(.VATCode) Then
                    If (Not String.IsNullOrWhiteSpace(.GoodsVATIndicator)) AndAlso (.GoodsVATIndicator <> "G" And .GoodsVATIndicator <> "V" And .GoodsVATIndicator <> "I") Then
                        AddMessage("InvalidGoodsVATIndicator", nlDetail.GoodsVATIndicator)
                        Return False
                    End If
                Else
                    ' Without a VAT code, any non-blank indicator is rejected as unneeded.
                    If (Not String.IsNullOrWhiteSpace(.GoodsVATIndicator)) Then
                        AddMessage("GoodsVATNotRequired")
                        Return False
                    End If
                End If
            Else
                ' If NLVATLINES is missing, it defaults to False, so any indicator is rejected
                ' here.
                If (Not String.IsNullOrWhiteSpace(.GoodsVATIndicator)) Then
                    AddMessage("GoodsVATNotAllowed")
                    Return False
                End If
            End If


        End With
        Return True
    End Function
End Class
End Namespace
