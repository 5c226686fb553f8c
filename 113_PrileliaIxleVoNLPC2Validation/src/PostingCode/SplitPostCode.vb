' Checks a posting code record and fills in its cost centre and account code. A non-blank combined
' code is split by the post-code validator; otherwise the separately entered parts are each
' checked through the code structure provider. Failures record a message key and return False.
Imports Prilelia.IxleVo.Common.Types
Imports Prilelia.IxleVo.Common.Validation
Imports Prilelia.IxleVo.Finance.Common
Imports Prilelia.IxleVo.Finance.Common.Exceptions
Imports Prilelia.IxleVo.Finance.Common.Validation
Imports Prilelia.IxleVo.Finance.Types
Imports Prilelia.IxleVo.Finance.Types.GL
Imports Spring.Context
Imports Spring.Context.Support
Namespace PostingCode
Public Class SplitPostCode
    Inherits MasterDTOValidatorBase(Of PostingCodeDTO)
    Public Property PostCodeValidator As IPostCodeValidator
    Public Property CodeStructureProvider As CodeStructureProvider
    Public Property PostingCodeStructure As IPostingCodeStructure

    Protected Overrides Function InternalValidate(objectToValidate As PostingCodeDTO) As Boolean
        If String.IsNullOrWhiteSpace(objectToValidate.Code) = False Then
            ' Only these two exception types become messages; any other exception from Validate
            ' reaches the caller.
            Try
                PostCodeValidator.Validate(objectToValidate.Code, Nothing, Nothing, Nothing)
            Catch ex As PostCodeNotSetValidationException
                AddMessage("SplitPostCode.POSTCODENOTSET")
                Return False
            Catch ex As InvalidAccountCodeValidationException
                AddMessage("SplitPostCodeInvalidAccountCode")
                Return False
            End Try
            ' The split parts come from the validator's own properties, so this must follow a
            ' successful Validate call on the same validator.
            objectToValidate.CostCentre = PostCodeValidator.CostCentreCode
            objectToValidate.AccountCode = PostCodeValidator.AccountCode
        Else
            ' Without a combined code both parts are required; a blank in either rejects the
            ' record.
            If String.IsNullOrWhiteSpace(objectToValidate.AccountCode) OrElse String.IsNullOrWhiteSpace(objectToValidate.CostCentre) Then
                AddMessage("SplitPostCode.NOPOSTCODE")
                Return False
            End If
            objectToValidate.CostCentre = CodeStructureProvider.GetCostCentre().ValidateCode(objectToValidate.CostCentre, True)
            objectToValidate.AccountCode = CodeStructureProvider.GetAccountCode().ValidateCode(objectToValidate.AccountCode, True)
        End If
        Return True
    End Function

End Class
End Namespace
