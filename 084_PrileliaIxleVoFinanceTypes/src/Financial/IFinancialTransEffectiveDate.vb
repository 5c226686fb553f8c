' The date fields a transaction item carries: a nullable effective date, plus period and year as
' strings.
Imports Prilelia.DTO.Base.Core

Namespace Financial
Public Interface IFinancialTransEffectiveDate
    Inherits IBusinessObjectWithSource

    Property EffectiveDate As Nullable(Of Date)

    Property TransPeriod As String

    Property TransYear As String

End Interface
End Namespace
