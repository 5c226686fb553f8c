' Works out licence status messages for standard licences. StandardLicenceSummariser fills in one
' product's summary from two stores: the installed-products store supplies the name, and the
' activation store supplies the licence terms. StandardGeneralSummariser checks the activation as
' a whole. Each method runs its checks in a fixed order; the first check that fails writes Message
' and returns. The sync and async versions follow the same sequence, but the per-product expiry
' tests differ: the sync one compares calendar dates and the async one compares full timestamps.
Imports System.Threading.Tasks
Imports Prilelia.Lic.Api.Common
Imports Prilelia.Lic.Api.Common.ComputerIds
Imports Prilelia.Lic.Api.Common.Storage
Imports Prilelia.Lic.Api.NonEnterprise.Summary
Imports Prilelia.Licence.Online.Types
Imports Prilelia.Licence.Online.Types.Standard

Namespace NonEnterprise.Standard
    ''' <summary>
    ''' Fills one product's summary. The product must be in the activation's product list and its
    ''' remote desktop, virtual machine and expiry terms must allow use on this computer.
    ''' </summary>
    Public Class StandardLicenceSummariser
        Implements IGetProductSummary(Of StandardLicenceSummary)
        ''' <summary>
        ''' Number of days before expiry at which a non-demo licence is reported as Warning instead
        ''' of Ok.
        ''' </summary>
        Dim _warningDays As Integer
        Dim _uInfoStore As IGetStore(Of UserInfo)
        Dim _licStore As IGetStore(Of ActivationDto)
        Dim _rdpValidator As IRdpValidator
        Public Sub New(warningDays As Integer, uInfoStore As IGetStore(Of UserInfo), licStore As IGetStore(Of ActivationDto), rdpValidator As IRdpValidator)
            _warningDays = warningDays
            _uInfoStore = uInfoStore
            _licStore = licStore
            _rdpValidator = rdpValidator
        End Sub

        ''' <summary>
        ''' Status starts as Error and becomes Ok only when every check passes. Every early return
        ''' leaves it as Error, except the expiry-warning branch, which sets Warning itself.
        ''' </summary>
        Public Sub GetSummary(prodCode As String, summary As StandardLicenceSummary) Implements IGetProductSummary(Of StandardLicenceSummary).GetSummary
            summary.Status = LicenceStatus.[Error]
            summary.ProductCode = prodCode
            Try
                ' Single throws if no installed product or more than one matches. The catch then
                ' names it "Product not installed", and the licence checks below still run.
                summary.ProductName = _uInfoStore.GetItem.InstalledProducts.Single(Function(p) p.ProductCode = prodCode).ProductName
            Catch ex As Exception
                summary.ProductName = "Product not installed"
            End Try

            Try
                ' SingleOrDefault returns Nothing when no product matches. Duplicate matches throw
                ' instead, as does a missing activation or product list, and the catch below
                ' reports those cases as an unreadable licence.
                Dim prodInfo As StandardProductDto = _licStore.GetItem.StandardActivation.Products.SingleOrDefault(Function(p) p.ProductCode = prodCode)
                If prodInfo Is Nothing Then
                    summary.Message = $"You are not licensed to use {summary.ProductName}. Contact your IT administrator."
                    Return
                End If
                ' These are copied before the remote desktop and virtual machine checks, so the
                ' summary shows the demo flag and expiry even when one of those checks rejects the
                ' licence.
                summary.IsDemo = prodInfo.IsDemo
                summary.Expiry = prodInfo.ExpiryDate
                ' The remote desktop check comes first. If a session is both remote and virtual
                ' and neither is allowed, the remote desktop message is the one shown.
                If _rdpValidator.IsRemoteDesktop AndAlso Not prodInfo.AllowRemoteDesktop Then
                    summary.Message = "Remote desktop was detected. To use remote desktop, contact Prilelia for a Terminal Services/Citrix licence."
                    Return
                End If
                If _rdpValidator.IsVirtualMachine AndAlso Not prodInfo.AllowVirtualMachine Then
                    summary.Message = "Excelerator cannot be used inside a virtual machine."
                    Return
                End If

                ' Only the dates are compared, so the licence stays valid through its whole expiry
                ' day. For example, if it expires today at 09:00 and it is now 15:00, both sides
                ' are today's date, so the check passes.
                If prodInfo.ExpiryDate.Date < Now.Date Then
                    summary.Message = $"Your {summary.ProductName} licence has expired. Contact your IT administrator."
                    Return
                End If
                ' With _warningDays = 14, an expiry 10 days from today gives Warning, but one
                ' exactly 14 days away does not. Demo licences skip this branch and fall through
                ' to "Demo Licence" with Status Ok.
                If prodInfo.ExpiryDate.Date < Now.Date.AddDays(_warningDays) AndAlso prodInfo.IsDemo = False Then
                    summary.Status = LicenceStatus.Warning
                    ' TimeSpan.Days truncates toward zero. An expiry 2.5 days away reads "2 days",
                    ' and one later today reads "0 days".
                    summary.Message = $"Your {summary.ProductName} licence will expire in {prodInfo.ExpiryDate.Subtract(Now).Days} days. Contact your IT administrator to avoid interruption."
                    Return
                End If
                If prodInfo.IsDemo Then
                    summary.Message = "Demo Licence"
                Else
                    summary.Message = "Licensed"
                End If
            Catch
                summary.Message = "Could not read licence. Contact your IT administrator."
                Return
            End Try

            ' Reached only after the demo or licensed message is set. The Warning branch returns
            ' before this line, so Warning is never overwritten with Ok.
            summary.Status = LicenceStatus.Ok
        End Sub
        ''' <summary>
        ''' Same check sequence as GetSummary, with both stores read asynchronously.
        ''' </summary>
        Public Async Function GetSummaryAsync(prodCode As String, summary As StandardLicenceSummary) As Task Implements IGetProductSummary(Of StandardLicenceSummary).GetSummaryAsync
            summary.Status = LicenceStatus.[Error]
            summary.ProductCode = prodCode
            Try
                Dim uInfo As UserInfo = Await _uInfoStore.GetItemAsync
                summary.ProductName = uInfo.InstalledProducts.Single(Function(p) p.ProductCode = prodCode).ProductName
            Catch ex As Exception
                summary.ProductName = "Product not installed"
            End Try

            Try
                Dim act As ActivationDto = Await _licStore.GetItemAsync
                Dim prodInfo As StandardProductDto = act.StandardActivation.Products.SingleOrDefault(Function(p) p.ProductCode = prodCode)
                If prodInfo Is Nothing Then
                    summary.Message = $"You are not licensed to use {summary.ProductName}. Contact your IT administrator."
                    Return
                End If
                summary.IsDemo = prodInfo.IsDemo
                summary.Expiry = prodInfo.ExpiryDate
                If _rdpValidator.IsRemoteDesktop AndAlso Not prodInfo.AllowRemoteDesktop Then
                    summary.Message = "Remote desktop was detected. To use remote desktop, contact Prilelia for a Terminal Services/Citrix licence."
                    Return
                End If
                If _rdpValidator.IsVirtualMachine AndAlso Not prodInfo.AllowVirtualMachine Then
                    summary.Message = "Excelerator cannot be used inside a virtual machine."
                    Return
                End If

                ' Unlike the sync version, this compares full timestamps. A licence expiring today
                ' at 09:00 counts as expired here at 15:00, while GetSummary still accepts it.
                If prodInfo.ExpiryDate < Now Then
                    summary.Message = $"Your {summary.ProductName} licence has expired. Contact your IT administrator."
                    Return
                End If
                ' The warning window is measured from the current instant, not from the start of
                ' today.
                If prodInfo.ExpiryDate < Now.AddDays(_warningDays) AndAlso prodInfo.IsDemo = False Then
                    summary.Status = LicenceStatus.Warning
                    summary.Message = $"Your {summary.ProductName} licence will expire in {prodInfo.ExpiryDate.Subtract(Now).Days} days. Contact your IT administrator to avoid interruption."
                    Return
                End If
                If prodInfo.IsDemo Then
                    summary.Message = "Demo Licence"
                Else
                    summary.Message = "Licensed"
                End If
            Catch
                summary.Message = "Could not read licence. Contact your IT administrator."
                Return
            End Try

            summary.Status = LicenceStatus.Ok
        End Function

    End Class

    ''' <summary>
    ''' Checks the activation as a whole, not any single product. The stored licence must pass the
    ''' validator, its activation must not have lapsed, and it must belong to this computer.
    ''' </summary>
    Public Class StandardGeneralSummariser
        Implements IGetGeneralSummary(Of StandardLicenceSummary)
        Dim _licStore As IGetStore(Of ActivationDto)
        Dim _licValidator As ILicenceValidator
        Dim _cidManager As IComputerIdManager
        Public Sub New(licStore As IGetStore(Of ActivationDto), licValidator As ILicenceValidator, cidManager As IComputerIdManager)
            _licStore = licStore
            _licValidator = licValidator
            _cidManager = cidManager
        End Sub

        ''' <summary>
        ''' Status and Message are written only on failure. When all three checks pass, the summary
        ''' keeps whatever values the caller or an earlier summariser left in it.
        ''' </summary>
        Public Sub GetSummary(summary As StandardLicenceSummary) Implements IGetGeneralSummary(Of StandardLicenceSummary).GetSummary
            Try
                If Not _licValidator.IsExistingLicenceValid Then
                    summary.Message = "No valid licence was found. Have you registered your computer?"
                    summary.Status = LicenceStatus.[Error]
                    Return
                End If
                Dim prodInfo As StandardActivationDto = _licStore.GetItem.StandardActivation
                ' An activation with no expiry date never asks for a refresh. When a date is
                ' present, the full timestamp is compared with the current time.
                If prodInfo.ActivationExpiryDate.HasValue AndAlso prodInfo.ActivationExpiryDate < Now Then
                    summary.Message = "Please connect to the internet to refresh your licence."
                    summary.Status = LicenceStatus.[Error]
                    Return
                End If
                ' The stored activation's machine id must equal this computer's id. A licence
                ' copied from another machine passes the earlier checks but fails here.
                If prodInfo.MachineId <> _cidManager.GetComputerId Then
                    summary.Message = "This licence was meant for another computer. Contact your IT administrator."
                    summary.Status = LicenceStatus.[Error]
                    Return
                End If
            Catch ex As Exception
                summary.Status = LicenceStatus.[Error]
                summary.Message = "Error reading licence"
            End Try
        End Sub
        ''' <summary>
        ''' Mirrors GetSummary, awaiting the validator and the store. The computer id is still read
        ''' synchronously.
        ''' </summary>
        Public Async Function GetSummaryAsync(summary As StandardLicenceSummary) As Task Implements IGetGeneralSummary(Of StandardLicenceSummary).GetSummaryAsync
            Try
                If Not Await _licValidator.IsExistingLicenceValidAsync Then
                    summary.Message = "No valid licence was found. Have you registered your computer?"
                    summary.Status = LicenceStatus.[Error]
                    Return
                End If
                Dim prodInfo As StandardActivationDto = (Await _licStore.GetItemAsync).StandardActivation
                If prodInfo.ActivationExpiryDate.HasValue AndAlso prodInfo.ActivationExpiryDate < Now Then
                    summary.Message = "Please connect to the internet to refresh your licence."
                    summary.Status = LicenceStatus.[Error]
                    Return
                End If
                If prodInfo.MachineId <> _cidManager.GetComputerId Then
                    summary.Message = "This licence was meant for another computer. Contact your IT administrator."
                    summary.Status = LicenceStatus.[Error]
                    Return
                End If
            Catch ex As Exception
                summary.Status = LicenceStatus.[Error]
                summary.Message = "Error reading licence"
            End Try
        End Function
    End Class
End Namespace
