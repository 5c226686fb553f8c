' Rejects a receipt when stock system settings conflict: batch info is switched off while
' inspection is not NONE.
Imports Prilelia.API.Common.Validation
Imports Prilelia.IxleVo.Common.Types.Interfaces
Imports Prilelia.IxleVo.Distribution.Types.Receipts

Namespace Validation
    Public Class STKeysValidator
        Inherits DTOValidatorBase(Of POReceiptBaseDTO)

        Public Property SageConfig As ISageConfiguration
        Public Property ProjectConfig As IProjectConfiguration

        Protected Overrides Function InternalValidate(ByVal validationContext As POReceiptBaseDTO) As Boolean
            ' Both settings are read every time, since And does not short-circuit; a conflict adds
            ' the message key and returns False.
            If SageConfig.GetString("STBATINFO") = "NO" And SageConfig.GetString("STINSPECT") <> "NONE" Then
                AddMessage("poreceipts.InvalidSTSystemKeys")
                Return False
            End If
            Return True
        End Function
    End Class
End Namespace
