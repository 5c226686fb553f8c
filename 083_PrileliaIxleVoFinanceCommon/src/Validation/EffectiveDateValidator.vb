' Fills in missing dates on a financial transaction item before running the inherited date checks.
' Dated defaults to today. When there is neither an effective date nor a full period and year, the
' effective date copies Dated, so the base class takes the calendar path instead of failing for
' want of a date.
Imports Prilelia.IxleVo.Finance.Types.Financial

Namespace Validation
Public Class EffectiveDateValidator
    Inherits DatesValidator(Of IFinancialTransItem)

    Protected Overrides ReadOnly Property BaseProperties() As String()
        Get
            Return New String() {"EffectiveDate"}
        End Get
    End Property

    Protected Overrides Function Validate(ByVal financialTransItem As IFinancialTransItem) As Boolean
        DefaultEffectiveDate(financialTransItem)
        Return MyBase.Validate(financialTransItem)
    End Function

    Protected Overridable Sub DefaultEffectiveDate(ByVal financialTransItem As IFinancialTransItem)
        With financialTransItem
            If Not .Dated.HasValue Then
                .Dated = TodaysDate.FullDate()
            End If

            If Not .EffectiveDate.HasValue And _
                (String.IsNullOrWhiteSpace(.TransPeriod) Or String.IsNullOrWhiteSpace(.TransYear)) Then

                If Not .EffectiveDate.HasValue Then
                    .EffectiveDate = .Dated
                End If

            End If
        End With
    End Sub

End Class
End Namespace
