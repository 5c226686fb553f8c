' Handles licence activation: it builds request codes, validates activation XML into a user,
' overwrites the licence from XML, and fetches the user, optionally by product codes.
Namespace Licence
Public Interface ILicenceActivationService
    Sub OverwriteLicence(licenceXML As String)

    Function GetRequestCode(request As RequestHolder) As String

    Function ValidateActivationCode(licenceXML As String) As UserDTO

    Function GetUser() As UserDTO
    Function GetUser(productCodes As IEnumerable(Of String)) As UserDTO
End Interface
End Namespace
