' Contract filling a caller-supplied LicenceSummary-derived object rather than returning a new
' one.
Imports Prilelia.Licence.Online.Types

Namespace NonEnterprise.Summary
Public Interface IGetGeneralSummary(Of TSummary As {New, LicenceSummary})

    Sub GetSummary(summary As TSummary)
    Function GetSummaryAsync(summary As TSummary) As Task

End Interface
End Namespace
