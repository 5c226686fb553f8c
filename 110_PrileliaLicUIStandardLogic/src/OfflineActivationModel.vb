' Wraps the licence manager's offline activation steps for the UI: getting the registration code,
' checking a pasted activation code and writing the licence. Each call is passed straight to the
' injected manager.
Imports Prilelia.Lic.Api.NonEnterprise.LicenceManager
Imports Prilelia.Lic.UI.Standard.Types

Public Class OfflineActivationModel
    Implements IOfflineActivationModel

    Private ReadOnly _licManager As ILicenceManager

    Public Sub New(licManager As ILicenceManager)
        _licManager = licManager
    End Sub

    Public Sub WriteLicence(licenceXml As String) Implements IOfflineActivationModel.WriteLicence
        _licManager.WriteLicence(licenceXml)
    End Sub

    ''' <summary>
    ''' The activation code is checked as licence XML, and WriteLicence does not require this check
    ''' to run first.
    ''' </summary>
    Public Function IsActivationCodeValid(activationCode As String) As Boolean Implements IOfflineActivationModel.IsActivationCodeValid
        Return _licManager.IsLicenceXmlValid(activationCode)
    End Function

    Public Async Function GetRegistrationCode() As Task(Of String) Implements IOfflineActivationModel.GetRegistrationCode
        Return Await _licManager.GetRegistrationCodeAsync
    End Function
End Class
