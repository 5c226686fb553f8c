' Two validators, one for the BusinessDTO-based pipeline and one for the IFinancialTransDetail
' pipeline, apply the same rule to a detail line. It passes when it has a NominalCode, or, without
' one, when both ProjectCode and ExpRevCode are present; otherwise each records MissingAllCodes
' and returns False.
Imports Prilelia.IxleVo.Finance.Types.Financial
Namespace Validation.FinancialTransaction.Detail

    Public Class CodeMissingValidatorNew
        Inherits DetailValidatorNew

        Protected Overrides Function InternalValidate(ByVal transDetail As Prilelia.DTO.Base.BusinessDTO) As Boolean
            Dim transDetail_ = DirectCast(transDetail, IFinancialTransDetail)

            ' Example: NominalCode Nothing, ProjectCode set and ExpRevCode Nothing fails; a set
            ' NominalCode passes whatever the other two hold.
            If transDetail_.NominalCode Is Nothing AndAlso (transDetail_.ProjectCode Is Nothing _
                Or transDetail_.ExpRevCode Is Nothing) Then
                AddMessage("MissingAllCodes")
                Return False
            End If

            transDetail_ = Nothing

            Return True
        End Function

    End Class

    Public Class CodeMissingValidator
        Inherits DetailValidator

        Protected Overrides Function Validate(ByVal transDetail As IFinancialTransDetail) As Boolean
            With transDetail

                If .NominalCode Is Nothing AndAlso (.ProjectCode Is Nothing _
                    Or .ExpRevCode Is Nothing) Then

                    AddMessage("MissingAllCodes")
                    Return False

                End If

            End With
            Return True
        End Function

    End Class

End Namespace
