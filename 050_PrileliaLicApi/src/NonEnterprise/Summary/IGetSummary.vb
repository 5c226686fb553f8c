' Returns a TSummary for one product code, or a collection for all products; inheriting ILicType
' tags each provider with a LicenceType.
Imports Prilelia.Lic.Api.NonEnterprise.LicType
Imports Prilelia.Licence.Online.Types

Namespace NonEnterprise.Summary
Public Interface IGetSummary(Of TSummary As {New, LicenceSummary})
    Inherits ILicType

    Function GetSummaryAsync(prodCode As String) As Task(Of TSummary)
    Function GetSummary(prodCode As String) As TSummary
    Function GetAllSummaries() As ICollection(Of TSummary)
    Function GetAllSummariesAsync() As Task(Of ICollection(Of TSummary))

End Interface
End Namespace
