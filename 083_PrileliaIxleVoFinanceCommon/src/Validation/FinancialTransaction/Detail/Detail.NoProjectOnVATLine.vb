' Two validators refuse a project code on a VAT line: a line whose GoodsVATIndicator is V fails
' with ProjectBlankForVATLine if its ProjectCode holds any non-whitespace text. The New variant
' also reports itself as critical.
Imports Prilelia.IxleVo.Finance.Types.Financial
Imports Prilelia.IxleVo.Finance.Types.CE
Imports Prilelia.IxleVo.Finance.Types.PR

Namespace Validation.FinancialTransaction.Detail

    Public Class NoProjectOnVATLineNew

        Inherits DetailValidatorNew

        ''' <summary>
        ''' Returns True unconditionally; the NoProjectOnVATLine class below has no such override.
        ''' </summary>
        Public Overrides ReadOnly Property IsCritical() As Boolean
            Get
                Return True
            End Get
        End Property


        Protected Overrides Function InternalValidate(ByVal transDetail As Prilelia.DTO.Base.BusinessDTO) As Boolean
            Dim transDetail_ = DirectCast(transDetail, IFinancialTransDetail)

            ' Example: indicator V with ProjectCode P1 fails; V with a blank or spaces-only
            ' ProjectCode passes; G passes whatever the project.
            If transDetail_.GoodsVATIndicator = "V" _
                AndAlso Not String.IsNullOrWhiteSpace(transDetail_.ProjectCode) Then

                AddMessage("ProjectBlankForVATLine")
                Return False

            End If

            Return True
        End Function

    End Class

    Public Class NoProjectOnVATLine
        Inherits DetailValidator

        Protected Overrides Function Validate(ByVal transDetail As IFinancialTransDetail) As Boolean
            With transDetail
                If .GoodsVATIndicator = "V" _
                    AndAlso Not String.IsNullOrWhiteSpace(.ProjectCode) Then

                    AddMessage("ProjectBlankForVATLine")
                    Return False

                End If

            End With
            Return True
        End Function

    End Class

End Namespace
