' Checks one GL account code on a cost of sale codes record, with subclasses choosing the field
' through GetCode and the message prefix through MessageIDPrefix. A blank code passes, while any
' other code goes to the ValidGLCode service and a non-Nothing result becomes a message.
Imports Prilelia.IxleVo.Distribution.Types.CostOfSales
Imports Prilelia.IxleVo.Finance.Common.Validation.GL
Imports Prilelia.IxleVo.Finance.Types.GL
Imports Prilelia.IxleVo.Common.Validation

Namespace Validation
Public MustInherit Class AccountValidator
    Inherits MasterDTOValidatorBase(Of CostOfSaleCodesDTO)

    ''' <summary>
    ''' Must be assigned before InternalValidate runs on a non-blank code.
    ''' </summary>
    Public Property ValidGLCode As IValidGLCode
    Public MustOverride ReadOnly Property MessageIDPrefix As String
    Default Public MustOverride ReadOnly Property GetCode(costOfSaleCodesDTO As CostOfSaleCodesDTO) As String

    Protected Overrides Function InternalValidate(costOfSaleCodesDTO As CostOfSaleCodesDTO) As Boolean
        If String.IsNullOrWhiteSpace(GetCode(costOfSaleCodesDTO)) Then
            Return True
        End If

        Dim glCodeDetails As New GLDetailsDTO With {
            .NominalCode = GetCode(costOfSaleCodesDTO)
        }
        Dim glCodeValidationOptions As New ValidGLCodeOptions With {
            .AllowShortCodes = True,
            .AllowGeneratedCodes = False
        }
        ' A Nothing result means valid, and for example the prefix "SalesAccountValidator." with
        ' MessageId M gives "SalesAccountValidator.M".
        Dim validationResult As ValidGLCodeResultDTO = ValidGLCode.Validate(glCodeDetails, glCodeValidationOptions)
        If (validationResult IsNot Nothing) Then
            Dim fieldNames As New List(Of String)
            ' This validator's own parameters come first, then any extra field names from the
            ' result.
            fieldNames.AddRange(MessageParameters)
            If (validationResult.AdditionFieldNames IsNot Nothing) Then
                fieldNames.AddRange(validationResult.AdditionFieldNames)
            End If
            AddMessage(costOfSaleCodesDTO, MessageIDPrefix + validationResult.MessageId, fieldNames)
            Return False
        End If
        Return True
    End Function

End Class
End Namespace
