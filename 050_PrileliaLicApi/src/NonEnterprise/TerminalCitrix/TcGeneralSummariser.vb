Imports Prilelia.Lic.Api.Common.ComputerIds
Imports Prilelia.Lic.Api.Common.Storage
Imports Prilelia.Licence.Online.Types
Imports Prilelia.Licence.Online.Types.TerminalCitrix

Namespace NonEnterprise.TerminalCitrix
''' <summary>
''' Gets a license summary that displays the overall status of the licence.
''' </summary>
Public Class TcGeneralSummariser
    Implements Summary.IGetGeneralSummary(Of LicenceSummary)

    Private ReadOnly _licStore As IGetStore(Of ActivationDto)


    Private ReadOnly _licValidator As Common.ILicenceValidator

    Private ReadOnly _cidManager As IComputerIdManager

    ''' <summary>
    ''' Create a new TcGeneralSummariser
    ''' </summary>
    ''' <param name="licStore">The licence store used to check if the licence is still valid.</param>
    ''' <param name="licValidator">The licence validator use to determine if the licence is valid</param>
    ''' <param name="cidManager">The computer id manager to use to check if the licence is available to this computer</param>
    Public Sub New(licStore As IGetStore(Of ActivationDto), licValidator As Common.ILicenceValidator, cidManager As IComputerIdManager)
        _licStore = licStore


        _licValidator = licValidator
        _cidManager = cidManager
    End Sub


    ''' <summary>
    ''' Populates licence status information held in the licence
    ''' </summary>
    ''' <param name="summary">The summary to populate</param>
    Public Sub GetSummary(summary As LicenceSummary) Implements Summary.IGetGeneralSummary(Of LicenceSummary).GetSummary
        ' Checks run in this order and stop at the first failure, which always sets Unlicensed. If
        ' every check passes, the summary is left untouched, so the Status and Message the caller
        ' set still stand.
        If Not _licValidator.IsExistingLicenceValid() Then
            summary.Message = "No valid licence was found. Have you registered your server?"
            summary.Status = LicenceStatus.Unlicensed

            Return
        End If

        ' Only read after validation passes. Only the Terminal Citrix part of the activation is
        ' examined.
        Dim lic As TCActivationDto = _licStore.GetItem().TerminalCitrixActivation

        ' A licence with no activation expiry date never fails this check. Now is local time, so
        ' the cut-off follows the machine clock and time zone.
        If lic.ActivationExpiryDate.HasValue AndAlso lic.ActivationExpiryDate < Now Then
            summary.Message = "Please connect to the internet to refresh your licence."
            summary.Status = LicenceStatus.Unlicensed

            Return
        End If

        ' The server id must be present in the licence as returned. No case folding is applied
        ' here, unlike the client name check in TcLicenceSummariser.
        If Not lic.ServerIds.Contains(_cidManager.GetComputerId()) Then
            summary.Message = "This licence was meant for another server. Contact your IT administrator."
            summary.Status = LicenceStatus.Unlicensed

            Return
        End If
    End Sub

    ''' <summary>
    ''' Populates licence status information held in the licence
    ''' </summary>
    ''' <param name="summary">The summary to populate</param>
    Public Async Function GetSummaryAsync(summary As LicenceSummary) As Task Implements Summary.IGetGeneralSummary(Of LicenceSummary).GetSummaryAsync
        ' Same order, statuses and messages as GetSummary, so keep both in step.
        If Not Await _licValidator.IsExistingLicenceValidAsync() Then
            summary.Message = "No valid licence was found. Have you registered your server?"
            summary.Status = LicenceStatus.Unlicensed

            Return
        End If

        Dim lic As TCActivationDto = (Await _licStore.GetItemAsync()).TerminalCitrixActivation

        If lic.ActivationExpiryDate.HasValue AndAlso lic.ActivationExpiryDate < Now Then
            summary.Message = "Please connect to the internet to refresh your licence."
            summary.Status = LicenceStatus.Unlicensed

            Return
        End If

        If Not lic.ServerIds.Contains(_cidManager.GetComputerId()) Then
            summary.Message = "This licence was meant for another server. Contact your IT administrator."
            summary.Status = LicenceStatus.Unlicensed

            Return
        End If
    End Function
End Class
End Namespace
