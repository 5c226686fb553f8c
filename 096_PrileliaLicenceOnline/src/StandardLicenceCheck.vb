' Checks standard licences. It builds a licence manager whose storage and old computer-id folders
' point to a LicenceData subfolder of the application directory, starts one background refresh per
' process, and maps the summary to a LicenceDataDTO. Support.CopyFromSummary, also used by
' EnterpriseLicenceCheck, fills expiry, product code, licensed flag and error.
Imports Prilelia.API.Types.Core
Imports Prilelia.API.Types.Enterprise
Imports Prilelia.API.Types.Licence
Imports Prilelia.Lic.Api
Imports Prilelia.Lic.Api.Common.ComputerIds
Imports Prilelia.Lic.Api.NonEnterprise.LicenceManager
Imports Prilelia.Licence.Online.Types
Imports Prilelia.Licence.Online.Types.Enterprise
Imports Prilelia.Licence.Online.Types.Standard

Public Class StandardLicenceCheck
  Implements ILicenceCheck

  ''' <summary>
  ''' This flag is shared by every instance, so RefreshBackground runs only on the first
  ''' GetLicenceSummary call in the process.
  ''' </summary>
  Private Shared _isLicenceRefereshed As Boolean

  Private Function ChangeConfig(config As LicenceConfig) As LicenceConfig
    config.StorageFolder = My.Application.Info.DirectoryPath & "\LicenceData\"
    ' The V1 file name and exe name are kept from the incoming config, and only the folder is
    ' redirected.
    config.OldComputerIdConfig = new OldCidConfig(config.OldComputerIdConfig.V1CidFileName,My.Application.Info.DirectoryPath & "\LicenceData\",config.OldComputerIdConfig.ExeFileName)
    Return config
  End Function


  Public Function GetLicenceSummary(productCode As String) As LicenceDataDTO Implements ILicenceCheck.GetLicenceSummary
    Dim licenceManager As ILicenceManager = New LicenceManagerBuilder(AddressOf ChangeConfig).Build()
    If Not _isLicenceRefereshed Then
      licenceManager.RefreshBackground()
      _isLicenceRefereshed = True
    End If
    ' A code ending in "STPR" is looked up without it, for example "ABCSTPR" becomes "ABC".
    Dim licenceSummary As LicenceSummary = licenceManager.GetLicence(If(productCode.EndsWith("STPR"), productCode.Replace("STPR",String.Empty), productCode))
    Dim retVal As LicenceDataDTO = Support.CopyFromSummary(licenceSummary)
    ' Only a StandardLicenceSummary can mark a demo, which becomes Demo. Every other result is
    ' reported as Standard.
    If TypeOf (licenceSummary) Is StandardLicenceSummary Then
      If CType(licenceSummary, StandardLicenceSummary).IsDemo Then
        retVal.LicenceType = LicenceType.Demo
      Else
        retVal.LicenceType = LicenceType
      End If
    Else
      retVal.LicenceType = LicenceType
    End If

    Return retVal
  End Function

  Public ReadOnly Property LicenceType As LicenceType Implements ILicenceCheck.LicenceType
    Get
      Return LicenceType.Standard
    End Get
  End Property
End Class

Class Support

  Friend Shared Function CopyFromSummary(licenceSummary As LicenceSummary) As LicenceDataDTO
    Dim retVal As LicenceDataDTO
    retVal = New LicenceDataDTO With {
            .ExpiryDate = licenceSummary.Expiry,
            .ProductCode = licenceSummary.ProductCode
        }
    ' An Invalid status gives IsLicenced False and a LastError with code 0 and the summary's
    ' message. Any other status counts as licensed with no error.
    If licenceSummary.Status = Types.LicenceStatus.Invalid Then
      retVal.LastError = New LicenceError(0, licenceSummary.Message)
    End If
    retVal.IsLicenced = licenceSummary.Status <> Types.LicenceStatus.Invalid
    Return retVal
  End Function
End Class
