' Builds an enterprise licence manager for each call, looks up the licence for a product code, and
' turns the summary into a LicenceDataDTO marked Enterprise that carries the user limit.
' ChangeLicenceConfig is handed to the builder as the config callback. It reads
' LicenceFolderProvider, so that property needs to be assigned first.
Imports Prilelia.API.Types.Core
Imports Prilelia.API.Types.Enterprise
Imports Prilelia.API.Types.Licence
Imports Prilelia.Lic.Api
Imports Prilelia.Licence.Online.Types
Imports Prilelia.Licence.Online.Types.Enterprise

Public NotInheritable Class EnterpriseLicenceCheck
  Implements ILicenceCheck


  Public Property LicenceFolderProvider As ILicenceFolderProvider

  Public Function GetLicenceSummary(productCode As String) As LicenceDataDTO Implements ILicenceCheck.GetLicenceSummary
    ' No manager is cached, so each call builds a fresh one from the adjusted config.
    Dim licenceSummary As EnterpriseLicenceSummary = New EnterpriseLicenceManagerBuilder(AddressOf ChangeLicenceConfig).Build().GetLicence(productCode)
    Dim licenceData As LicenceDataDTO = Support.CopyFromSummary(licenceSummary)
    licenceData.LicenceType = LicenceType.Enterprise
    licenceData.NumberOfUsers = licenceSummary.UserLimit
    Return licenceData
  End Function


  ''' <summary>
  ''' A blank or whitespace-only folder leaves the incoming config untouched. Otherwise only
  ''' StorageFolder is replaced on the same object.
  ''' </summary>
  Private Function ChangeLicenceConfig(arg As LicenceConfig) As LicenceConfig
    Dim newFolder As String = LicenceFolderProvider.GetLicenceFolder()
    If String.IsNullOrWhiteSpace(newFolder) Then
      Return arg
    End If

    arg.StorageFolder = newFolder
    Return arg
  End Function

  Public ReadOnly Property LicenceType As LicenceType Implements ILicenceCheck.LicenceType
    Get
      Return Prilelia.API.Types.Licence.LicenceType.Enterprise
    End Get
  End Property
End Class
