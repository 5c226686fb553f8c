' Validates and normalises a detail line's nominal code. ValidNominalCode checks the entered code
' and reports failures by exception type, which become messages here. Its resolved posting code
' then replaces the entered value, and a code reached through a short code must also pass
' ShortCodeValidator. Last, when the PLMULTCOMP setting is YES, the code must start with the same
' character as the batch number.
Imports Prilelia.IxleVo.Common
Imports Prilelia.IxleVo.Finance.Types.PL
Imports Prilelia.IxleVo.Finance.Common.Exceptions
Imports Prilelia.DTO.Base
Imports Prilelia.IxleVo.Common.Types.Interfaces
Imports Prilelia.IxleVo.Finance.Common.Validation

Namespace Validation.Detail
    Public Class NominalCodeValidator
        Inherits SEDTOValidatorNew(Of PLInvoiceDetailDTO)

        Public Property ValidNominalCode As ValidNominalCode
        Public Property ShortCodeValidator As ShortCodeValidator

        Protected Overrides Function InternalValidate(objectToValidate As PLInvoiceDetailDTO) As Boolean
            Dim res As Boolean = True
            ' A blank nominal code or missing short-code data becomes an empty string, so the
            ' message parameters never hold Nothing.
            MessageParameters = {If(String.IsNullOrWhiteSpace(objectToValidate.NominalCode), "", objectToValidate.NominalCode), If(objectToValidate.ShortCodeData Is Nothing, "", objectToValidate.ShortCodeData.ShortCode)}.ToList()

            ' A project code needs a nominal code; this failure adds no message of its own.
            If Not String.IsNullOrWhiteSpace(objectToValidate.ProjectCode) AndAlso String.IsNullOrWhiteSpace(objectToValidate.NominalCode) Then
                Return False
            End If

            ' Exceptions other than the three caught types reach the caller.
            Try
                ValidNominalCode.Validate(objectToValidate.NominalCode, True)
            Catch ex As NLCodeNotFoundValidationException
                AddMessage("NominalCodeValidator.NLCodeNotFound")
                Return False
            Catch ex As NLCodeCcNotFoundValidationException
                AddMessage("NominalCodeValidator.NLCodeCCNotFound")
                Return False
            Catch ex As NLCodeAcNotFoundValidationException
                AddMessage("NominalCodeValidator.NLCodeACNotFound")
                Return False
            End Try

            ' Kept before the overwrite below, because the short-code step needs the value as
            ' typed.
            Dim enteredCode As String = objectToValidate.NominalCode
            If Not ValidNominalCode.PostingCodeData Is Nothing Then
                objectToValidate.NominalCode = ValidNominalCode.PostingCodeData.Code
            End If

            ' When the code resolved through a short code, ShortCodeData.ShortCode is set from the
            ' entered nominal code before ShortCodeValidator runs.
            If Not ValidNominalCode.ShortCodeData Is Nothing Then
                If Not objectToValidate.ShortCodeData Is Nothing Then
                    objectToValidate.ShortCodeData.ShortCode = enteredCode
                End If

                If Not ShortCodeValidator.Validate(objectToValidate) Then
                    AddMessage("NominalCodeValidator.ShortCodeNotFound")
                    Return False
                End If
            End If

            ' Compares first characters after removing every "PI" from the batch number: batch
            ' PI3001 gives "3", so nominal 3400 passes and 4400 fails.
            If SageConfig.GetString("PLMULTCOMP") = "YES" AndAlso Left(objectToValidate.NominalCode, 1) <> Left(Replace(objectToValidate.PLInvoiceDTO.Batch.BatchNo, "PI", ""), 1) Then
                AddMessage("NominalCodeValidator.PLMULTCOMPNominalCode")
                res = False
            End If

            Return res
        End Function
    End Class
End Namespace
