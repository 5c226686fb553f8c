' Like the general summary contract, but it fills the given summary for one product code.
Imports Prilelia.Licence.Online.Types

Namespace NonEnterprise.Summary
Public Interface IGetProductSummary(Of TSummary As {New, LicenceSummary})

    Sub GetSummary(prodCode As String, summary As TSummary)
    Function GetSummaryAsync(prodCode As String, summary As TSummary) As Task

End Interface
End Namespace
