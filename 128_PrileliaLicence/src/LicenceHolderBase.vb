' Base for licence holders: a writable licence built with a fixed author key and the algorithms of
' a given system identifier method. Subclasses supply signature checking, the method itself, and
' licence lookups by product code, with and without validation.
Imports cSKModel = com.softwarekey.Client.Model

Imports com.softwarekey.Client.Licensing
Imports com.softwarekey.Client.Utils

Friend MustInherit Class LicenceHolderBase
    Inherits WritableLicense

    Friend MustOverride Function GetLicenceInformation(productCode As String) As API.Types.Licence.LicenceDataDTO
    Friend MustOverride ReadOnly Property LicenceMethod() As ISystemIdentifierMethod
    Friend MustOverride Function IsSignatureValid() As Boolean
    Friend MustOverride Function GetLicenceInformationWithoutValidation(productCode As String) As API.Types.Licence.LicenceDataDTO

    Private Shared ReadOnly EncryptionKey As New AuthorEncryptionKey(
        "<ENCRYPTION_KEY_ID>",
        "<ENCRYPTION_KEY_DATA>", False)

    Public Sub New(licMethod As ISystemIdentifierMethod)
        ' Only the method's Algorithms vary between instances; the other base arguments are fixed.
        MyBase.New(EncryptionKey, True, True, 0, "", licMethod.Algorithms)
    End Sub

End Class
