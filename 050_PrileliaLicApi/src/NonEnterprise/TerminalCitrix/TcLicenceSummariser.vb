Imports Prilelia.Lic.Api.Common.ComputerIds
Imports Prilelia.Lic.Api.Common.Storage
Imports Prilelia.Lic.Api.NonEnterprise.Summary
Imports Prilelia.Licence.Online.Types
Imports Prilelia.Licence.Online.Types.TerminalCitrix

Namespace NonEnterprise.TerminalCitrix
''' <summary>
''' Gets a licence summary that illustrates the licence status of the individual Terminal Citrix licences
''' </summary>
Public Class TcLicenceSummariser
    Implements IGetProductSummary(Of LicenceSummary)

    Private ReadOnly _warningDays As Integer

    Private ReadOnly _uInfoStore As IGetStore(Of UserInfo)

    Private ReadOnly _licStore As IGetStore(Of ActivationDto)

    Private ReadOnly _cidManager As IComputerIdManager

    ''' <summary>
    ''' Create a new TCLicenceSummariser
    ''' </summary>
    ''' <param name="warningDays">The minimum number of days needed before status changes to LicenceStatus.LicensedWithWarning</param>
    ''' <param name="uInfoStore">The userinfo store to retrieve user information from</param>
    ''' <param name="licStore">The licence store to retrieve licence information from</param>
    ''' <param name="cidManager">The computer id manage to determine if the licence is available on this client system</param>
    Public Sub New(warningDays As Integer, uInfoStore As IGetStore(Of UserInfo), licStore As IGetStore(Of ActivationDto), cidManager As IComputerIdManager)
        _warningDays = warningDays


        _uInfoStore = uInfoStore


        _licStore = licStore

        _cidManager = cidManager
    End Sub

    ''' <summary>
    ''' Populates licence status information held in the licence
    ''' </summary>
    ''' <param name="prodCode">The product code to get the summary for.</param>
    ''' <param name="summary">The summary to populate</param>
    Public Sub GetSummary(prodCode As String, summary As LicenceSummary) Implements IGetProductSummary(Of LicenceSummary).GetSummary
        summary.ProductCode = prodCode
        ' Set first so that every early return, including both catch paths, reports Unlicensed.
        ' Only the final lines grant Licensed.
        summary.Status = LicenceStatus.Unlicensed

        Try
            ' Single throws when the product is listed zero times or more than once. Both cases
            ' fall back to the placeholder name, which the later messages then show.
            summary.ProductName = _uInfoStore.GetItem().InstalledProducts _
                                             .Single(Function(p) p.ProductCode = prodCode).ProductName
        Catch ex As Exception
            summary.ProductName = "Product not installed"
        End Try

        Try
            ' SingleOrDefault returns Nothing when the product is absent but throws on a duplicate
            ' product code. A duplicate ends in the catch below as an unreadable licence.
            Dim prod As TCProductDto = _licStore.GetItem() _
                                                .TerminalCitrixActivation _
                                                .Products _
                                                .SingleOrDefault(Function(p) p.ProductCode = prodCode)

            ' Client names are compared case-insensitively by upper-casing both sides.
            If prod Is Nothing OrElse Not prod.ClientNames.Select(Function(n) n.ToUpper()).Contains(_cidManager.GetClientComputerName().ToUpper()) Then
                summary.Message = $"You are not licensed to use {summary.ProductName}. Contact your IT administrator."

                Return
            End If

            summary.Expiry = prod.ExpiryDate

            ' Compared by date only, so a licence expiring today counts as valid for the whole of
            ' today.
            If prod.ExpiryDate.Date < Now.Date Then
                summary.Message = $"Your {summary.ProductName} licence has expired. Contact your IT administrator."

                Return
            ElseIf prod.ExpiryDate.Date < Now.Date.AddDays(_warningDays) Then
                summary.Status = LicenceStatus.LicensedWithWarning
                ' Days truncates and counts from the current time of day. An expiry 2.7 days away
                ' shows 2, and the final day can show 0.
                summary.Message = $"Your {summary.ProductName} licence will expire in {prod.ExpiryDate.Subtract(Now).Days} days. Contact your IT administrator to avoid interruption."

                Return
            End If
        Catch ex As Exception
            ' Any failure reading the licence ends here, including a missing activation section,
            ' with Status still Unlicensed.
            summary.Message = "Could not read licence. Contact your IT administrator."

            Return
        End Try

        summary.Message = "Licensed"
        summary.Status = LicenceStatus.Licensed
    End Sub

    ''' <summary>
    ''' Populates licence status information held in the licence
    ''' </summary>
    ''' <param name="prodCode">The product code to get the summary for.</param>
    ''' <param name="summary">The summary to populate</param>
    Public Async Function GetSummaryAsync(prodCode As String, summary As LicenceSummary) As Task Implements IGetProductSummary(Of LicenceSummary).GetSummaryAsync
        ' Mirrors GetSummary step for step, so change both together.
        summary.ProductCode = prodCode
        summary.Status = LicenceStatus.Unlicensed

        Try
            summary.ProductName = (Await _uInfoStore.GetItemAsync()).InstalledProducts _
                                             .Single(Function(p) p.ProductCode = prodCode).ProductName
        Catch ex As Exception
            summary.ProductName = "Product not installed"
        End Try

        Try
            Dim prod As TCProductDto = (Await _licStore.GetItemAsync()) _
                                                .TerminalCitrixActivation _
                                                .Products _
                                                .SingleOrDefault(Function(p) p.ProductCode = prodCode)

            If prod Is Nothing OrElse Not prod.ClientNames.Select(Function(n) n.ToUpper()).Contains(_cidManager.GetClientComputerName().ToUpper()) Then
                summary.Message = $"You are not licensed to use {summary.ProductName}. Contact your IT administrator."

                Return
            End If

            summary.Expiry = prod.ExpiryDate

            If prod.ExpiryDate.Date < Now.Date Then
                summary.Message = $"Your {summary.ProductName} licence has expired. Contact your IT administrator."

                Return
            ElseIf prod.ExpiryDate.Date < Now.Date.AddDays(_warningDays) Then
                summary.Status = LicenceStatus.LicensedWithWarning
                summary.Message = $"Your {summary.ProductName} licence will expire in {prod.ExpiryDate.Subtract(Now).Days} days. Contact your IT administrator to avoid interruption."

                Return
            End If
        Catch ex As Exception
            summary.Message = "Could not read licence. Contact your IT administrator."

            Return
        End Try

        summary.Message = "Licensed"
        summary.Status = LicenceStatus.Licensed
    End Function
End Class
End Namespace
