' Checks a detail line's NominalCode against the injected IRVSValidator under the field name
' NominalCode. When the code is not allowed, it records RVSNominalCodeFailed with the code as
' argument and fails; otherwise it passes.
Imports Prilelia.IxleVo.Finance.Types.Financial
Imports Prilelia.IxleVo.Finance.Types.GL

Namespace Validation.FinancialTransaction.Detail

    Public Class DetailRVSValidator
        Inherits DetailValidator

        Private _RVSValidator As IRVSValidator

        Public Property RVSValidator() As IRVSValidator
            Get
                Return _RVSValidator
            End Get
            Set(ByVal value As IRVSValidator)
                _RVSValidator = value
            End Set
        End Property

        Protected Overrides Function Validate(ByVal financialTransDetail As IFinancialTransDetail) As Boolean

            With financialTransDetail

                ' RVSValidator must be assigned beforehand, and a Nothing NominalCode is handed to
                ' Allowed as it stands.
                If Not RVSValidator.Allowed("NominalCode", .NominalCode) Then
                    AddMessage("RVSNominalCodeFailed", .NominalCode)
                    Return False
                End If

            End With

            Return True

        End Function

    End Class

End Namespace
