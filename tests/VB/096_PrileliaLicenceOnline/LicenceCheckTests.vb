Imports System.IO
Imports Prilelia.API.Common.Licence
Imports Prilelia.API.Types.Core
Imports Prilelia.API.Types.Licence
Imports Prilelia.Licence.Online
Imports Xunit

Namespace LicenceOnline

    ''' <summary>
    ''' The licence checks behind every module's validate and save, on a machine that holds no
    ''' licence.
    ''' </summary>
    Public Class LicenceCheckTests

        ''' <summary>
        ''' A module's licence, as each server API's LicenceServiceFactory makes it.
        ''' </summary>
        Private Class NLJournalLicence
            Inherits LicenceService
            ''' <summary>
            ''' Both codes are per-module constants. Changing one points the check at a different
            ''' product's licence.
            ''' </summary>
            Public Overrides ReadOnly Property ProductCode As String = "ES200NLJSTPR"
            Public Overrides ReadOnly Property EnterpriseProductCode As String = "ES200NLJENPR"
        End Class

        ''' <summary>
        ''' Gives the enterprise check a folder that holds no licence.
        ''' </summary>
        Private Class LicenceFolder
            Implements ILicenceFolderProvider
            Public Function GetLicenceFolder() As String Implements ILicenceFolderProvider.GetLicenceFolder
                ' Each call returns a new random name under the temp path, so no earlier run can
                ' have left a licence there.
                Return Path.Combine(Path.GetTempPath(), "lic-" & Guid.NewGuid().ToString("N"))
            End Function
        End Class

        <Fact>
        Public Sub AModuleIsNotLicensedOnAnUnregisteredComputer()
            ' The standard check is given no folder provider. It must still report an unlicensed
            ' result rather than throw.
            Dim licence As New NLJournalLicence With {.LicenceCheck = New StandardLicenceCheck}

            ' GetLicenceDTO runs the assigned check and returns its findings as data, so a missing
            ' licence comes back in the DTO rather than as an exception.
            Dim dto = licence.GetLicenceDTO()

            Assert.False(dto.IsLicenced)
            Assert.False(dto.IsDemoLicence)
            Assert.Equal(LicenceType.Standard, dto.LicenceType)
            ' This exact text is what a user sees, so asserting it pins the wording.
            Assert.Equal("No valid licence was found. Have you registered your computer?", dto.LastError.ErrorString)
        End Sub

        <Fact>
        Public Sub AnEnterpriseModuleIsNotLicensedOnAnUnregisteredServer()
            ' The enterprise check looks for its licence in the folder the provider returns, here
            ' an empty one.
            Dim licence As New NLJournalLicence With {.LicenceCheck = New EnterpriseLicenceCheck With {.LicenceFolderProvider = New LicenceFolder}}

            Dim dto = licence.GetLicenceDTO()

            Assert.False(dto.IsLicenced)
            ' LicenceType follows the kind of check assigned, not whether a licence was found.
            Assert.Equal(LicenceType.Enterprise, dto.LicenceType)
            ' With no server licence, no user seats are granted.
            Assert.Equal(0, dto.NumberOfUsers)
        End Sub

    End Class

End Namespace
