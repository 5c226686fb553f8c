' Adapts a source of standard licence summaries so it can serve wherever general LicenceSummary
' values are asked for. Every member forwards to the wrapped source and converts what comes back.
' No other state is kept, so each call reads the source afresh.
Imports Prilelia.Lic.Api.NonEnterprise.Summary
Imports Prilelia.Lic.Api.NonEnterprise.LicType
Imports Prilelia.Licence.Online.Types
Imports Prilelia.Licence.Online.Types.Standard

Namespace NonEnterprise.Standard.Storage

    Public Class GetSummaryCast : Implements IGetSummary(Of LicenceSummary)

        Private ReadOnly _sum As IGetSummary(Of StandardLicenceSummary)

        Public Sub New(ByVal sum As IGetSummary(Of StandardLicenceSummary))
            _sum = sum
        End Sub


        Public ReadOnly Property LicenceType As LicenceType Implements IGetSummary(Of LicenceSummary).LicenceType
            Get
                Return _sum.LicenceType
            End Get
        End Property


        Public Function GetAllSummaries() As ICollection(Of LicenceSummary) Implements IGetSummary(Of LicenceSummary).GetAllSummaries
            ' Each StandardLicenceSummary is converted with CType, and ToList runs the query at
            ' once. The caller gets a new list, so two standard summaries give a two-item list in
            ' the same order.
            Return (From s As StandardLicenceSummary In _sum.GetAllSummaries() Select CType(s, LicenceSummary)).ToList()
        End Function


        Public Function GetSummary(prodCode As String) As LicenceSummary Implements IGetSummary(Of LicenceSummary).GetSummary
            ' The product code is passed through unchecked, and the result is converted implicitly
            ' on return.
            Return _sum.GetSummary(prodCode)
        End Function


        Public Async Function GetAllSummariesAsync() As Task(Of ICollection(Of LicenceSummary)) Implements IGetSummary(Of LicenceSummary).GetAllSummariesAsync
            Dim sum = Await _sum.GetAllSummariesAsync()

            Return (From s As StandardLicenceSummary In sum Select CType(s, LicenceSummary)).ToList()
        End Function


        Public Async Function GetSummaryAsync(prodCode As String) As Task(Of LicenceSummary) Implements IGetSummary(Of LicenceSummary).GetSummaryAsync
            Return Await _sum.GetSummaryAsync(prodCode)
        End Function

    End Class

End Namespace
