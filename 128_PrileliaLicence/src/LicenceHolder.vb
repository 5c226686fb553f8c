Imports Prilelia.API.Types.Licence
Imports Prilelia.API.Types.Licence.Standard

''' <summary>
''' The licence kept in the licence file: the activation last applied to it and the user and
''' product licences that activation names. An activation code comes from Prilelia as an
''' envelope, encrypted over a signed activation; it is opened with the envelope key and trusted
''' only when its signature checks against the signature key.
''' </summary>
Friend Class LicenceHolder
    Inherits LicenceHolderBase

    Friend Const EnvelopeEncryptionKey As String = "<ENVELOPE_ENCRYPTION_KEY>"
    Private Const SignatureKey As String = "<RSAKeyValue><Modulus>SIGNATURE_MODULUS_PLACEHOLDER</Modulus><Exponent>AQAB</Exponent></RSAKeyValue>"

    Private ReadOnly _licenceMethod As ISystemIdentifierMethod

    Public Sub New(licMethod As ISystemIdentifierMethod)
        MyBase.New(licMethod)
        _licenceMethod = licMethod
    End Sub

    ''' <summary>
    ''' The opened activation XML, or Nothing before one is applied.
    ''' </summary>
    Public Property LastActivation As String

    Friend Overrides ReadOnly Property LicenceMethod As ISystemIdentifierMethod
        Get
            Return _licenceMethod
        End Get
    End Property

    Public Sub ApplyActivation(activationXML As String)
        LastActivation = ObjectXMLWCFSerializer(Of Activation).OpenEnvelope(activationXML, EnvelopeEncryptionKey)
    End Sub

    Friend Overrides Function IsSignatureValid() As Boolean
        Return ObjectXMLWCFSerializer(Of Activation).CheckSignature(LastActivation, SignatureKey)
    End Function

    Public Function GetActivation() As Activation
        If String.IsNullOrWhiteSpace(LastActivation) Then Return Nothing
        Return ObjectXMLWCFSerializer(Of Activation).FromString(LastActivation)
    End Function

    Public Function GetUser() As UserDTO
        Return GetActivation()?.NewPersistedUser
    End Function

    Friend Overrides Function GetLicenceInformation(productCode As String) As LicenceDataDTO
        If Not IsSignatureValid() Then
            Return Unlicensed(productCode, LicenceError.ERROR_NOT_REGISTERED, productCode & " Error: Product not licenced")
        End If
        Return GetLicenceInformationWithoutValidation(productCode)
    End Function

    ''' <summary>
    ''' The product's licence as the activation's user holds it: licensed while it is authorised
    ''' for this computer and not past its expiry date.
    ''' </summary>
    Friend Overrides Function GetLicenceInformationWithoutValidation(productCode As String) As LicenceDataDTO
        Dim user As UserDTO = GetUser()
        Dim licence As LicenceInfo = user?.Licences?.FirstOrDefault(Function(l) l.ProductCode = productCode)
        If licence Is Nothing Then
            Return Unlicensed(productCode, LicenceError.ERROR_INVALID_PRODUCT, productCode & " Error: Product not licenced")
        End If

        Dim result As New LicenceDataDTO With {
            .ProductCode = productCode,
            .AuthorisedComputer = licence.AuthorisedComputer,
            .ExpiryDate = licence.ExpiryDate,
            .LicenceID = licence.LicenceID,
            .LicenceType = licence.LicenceType,
            .NumberOfUsers = licence.NumberOfUsers,
            .AllowedUsersCount = user.NumberOfUsers,
            .IsLicenced = licence.AuthorisedComputer AndAlso licence.ExpiryDate.Date >= Today
        }
        If Not licence.AuthorisedComputer Then
            result.LastError = New LicenceError(LicenceError.ERROR_LICENSE_SYSTEM_IDENTIFIERS_DONT_MATCH, productCode & " Error: Product not licenced for this computer")
        ElseIf Not result.IsLicenced Then
            result.LastError = New LicenceError(LicenceError.ERROR_LICENSE_EXPIRED, productCode & " Error: Licence expired")
        End If
        Return result
    End Function

    Private Shared Function Unlicensed(productCode As String, errorNumber As Integer, message As String) As LicenceDataDTO
        Return New LicenceDataDTO With {
            .ProductCode = productCode,
            .IsLicenced = False,
            .LastError = New LicenceError(errorNumber, message)
        }
    End Function
End Class
