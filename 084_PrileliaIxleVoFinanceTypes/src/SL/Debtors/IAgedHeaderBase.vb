' Header dates for ageing: an optional retrospective date and four optional period dates, each
' left Nothing when unset.
Namespace SL.Debtors
    Public Interface IAgedHeaderBase
        Property RetrospectiveDate As Nullable(Of Date)
        Property PeriodDate1 As Nullable(Of Date)
        Property PeriodDate2 As Nullable(Of Date)
        Property PeriodDate3 As Nullable(Of Date)
        Property PeriodDate4 As Nullable(Of Date)
    End Interface
End Namespace
