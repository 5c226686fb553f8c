Imports Prilelia.Lic.Api.NonEnterprise.LicType
Imports Prilelia.Lic.Api.Common.Service
Imports Prilelia.Lic.Api.Common.Storage
Imports Prilelia.Licence.Online.Types

Namespace NonEnterprise.Summary
''' <summary>
''' Fills summaries through the injected general and product providers; the LicenceType is only
''' stored and exposed.
''' </summary>
Public Class GetSummaryWithOutRefresh(Of TSummary As {New, LicenceSummary})
    Implements IGetSummary(Of TSummary)

    Private ReadOnly _general As IGetGeneralSummary(Of TSummary)
    Private ReadOnly _specific As IGetProductSummary(Of TSummary)
    Private ReadOnly _uInfo As IGetStore(Of UserInfo)

    Public Sub New(general As IGetGeneralSummary(Of TSummary), specific As IGetProductSummary(Of TSummary), uInfo As IGetStore(Of UserInfo), licType As LicenceType)

        _general = general
        _specific = specific
        _uInfo = uInfo

        Me._LicenceType = licType
    End Sub

    'Returns general and product information for a specified product code
    Private Function GetSummary(prodCode As String) As TSummary Implements IGetSummary(Of TSummary).GetSummary

        Dim GenInfo = New TSummary()

        'Get general information
        _general.GetSummary(GenInfo)

        ' As in GetAllSummaries, a licence that fails the general checks answers for every product.
        If GenInfo.Status = LicenceStatus.NoLicence Then Return GenInfo

        'Get product information pertaining to a specified product code
        _specific.GetSummary(prodCode, GenInfo)

        Return GenInfo
    End Function

    'Gets the summary objects for all installed products
    Public Function GetAllSummaries() As ICollection(Of TSummary) Implements IGetSummary(Of TSummary).GetAllSummaries

        Dim GenInfo = New TSummary()

        'Get general information
        _general.GetSummary(GenInfo)

        ' With no licence, the result is a single-item list holding only the general summary, and
        ' no product lookups are made.
        If GenInfo.Status = LicenceStatus.NoLicence Then
            Dim tempList = New List(Of TSummary)
            tempList.Add(GenInfo)

            Return tempList
        End If


        'Get product information for each locally installed product
        Dim Result = New List(Of TSummary)
        ' The product codes are copied to a list before the loop. If no products are installed,
        ' the result is an empty list. Each product summary is filled only by the product
        ' provider; unlike GetSummary, general fields are not set on it.
        For Each ProdCode In _uInfo.GetItem().InstalledProducts.Select(Function(p) p.ProductCode).ToList()
            Dim SpecInfo = New TSummary()
            Me._specific.GetSummary(ProdCode, SpecInfo)
            Result.Add(SpecInfo)
        Next

        Return Result
    End Function

    'Gets the summary objects for all installed products
    Public Async Function GetAllSummariesAsync() As Task(Of ICollection(Of TSummary)) Implements IGetSummary(Of TSummary).GetAllSummariesAsync
        Dim GenInfo = New TSummary()

        'Get general information
        Await _general.GetSummaryAsync(GenInfo)

        ' Same no-licence rule as GetAllSummaries: one general summary, no product lookups.
        If GenInfo.Status = LicenceStatus.NoLicence Then
            Dim tempList = New List(Of TSummary)
            tempList.Add(GenInfo)

            Return tempList
        End If

        'Get product information for each locally installed product
        Dim Result = New List(Of TSummary)
        For Each ProdCode In _uInfo.GetItem().InstalledProducts.Select(Function(p) p.ProductCode).ToList()
            Dim SpecInfo = New TSummary()
            ' Products are awaited one at a time, so each lookup starts only after the previous
            ' one finishes.
            Await Me._specific.GetSummaryAsync(ProdCode, SpecInfo)
            Result.Add(SpecInfo)
        Next

        Return Result
    End Function

    Public Async Function GetSummaryAsync(prodCode As String) As Task(Of TSummary) Implements IGetSummary(Of TSummary).GetSummaryAsync

        Dim GenInfo = New TSummary()

        'Get general information
        Await _general.GetSummaryAsync(GenInfo)

        If GenInfo.Status = LicenceStatus.NoLicence Then Return GenInfo

        'Get product information pertaining to a specified product code
        Await _specific.GetSummaryAsync(prodCode, GenInfo)

        Return GenInfo
    End Function

    Public ReadOnly Property LicenceType As LicenceType Implements ILicType.LicenceType
End Class
End Namespace
