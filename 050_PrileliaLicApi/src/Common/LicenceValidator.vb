Imports System.Threading.Tasks
Imports Prilelia.Lic.Api.Common.Encryption
Imports Prilelia.Lic.Api.Common.Serialisation
Imports Prilelia.Lic.Api.Common.Storage
Imports Prilelia.Licence.Online.Types

Namespace Common

    ''' <summary>
    ''' Decides whether licence XML, given directly or read from the store under one fixed file
    ''' name, both decrypts into an ActivationDto and carries a valid signature.
    ''' </summary>
    Public Class LicenceValidator
        Implements ILicenceValidator

        ''' <summary>
        ''' Name under which the licence is kept in _licStore; used for the existence check and for
        ''' both reads.
        ''' </summary>
        Private ReadOnly _licFileName As String
        Private ReadOnly _deserialiser As IDeserialise(Of ActivationDto)
        Private ReadOnly _sigChecker As ISignatureChecker
        Private ReadOnly _licStore As IStringStore

#Region "Constructor"

        Public Sub New(ByVal licFileName As String,
                       ByVal deserialiser As IDeserialise(Of ActivationDto),
                       ByVal sigChecker As ISignatureChecker,
                       ByVal licStore As IStringStore)

            ' Nothing gives ArgumentNullException, while a blank file name gives
            ' ArgumentOutOfRangeException below.
            If (licFileName Is Nothing) Then _
                Throw New ArgumentNullException(NameOf(licFileName))
            If (deserialiser Is Nothing) Then _
                Throw New ArgumentNullException(NameOf(deserialiser))
            If (sigChecker Is Nothing) Then _
                Throw New ArgumentNullException(NameOf(sigChecker))
            If (licStore Is Nothing) Then _
                Throw New ArgumentNullException(NameOf(licStore))

            If (String.IsNullOrWhiteSpace(licFileName)) Then _
                Throw New ArgumentOutOfRangeException(NameOf(licFileName))


            _licFileName = licFileName
            _deserialiser = deserialiser
            _sigChecker = sigChecker
            _licStore = licStore

        End Sub

#End Region

#Region "Public Methods"

        ''' <summary>
        ''' Deserialising runs first, so text that cannot be decrypted or parsed fails before the
        ''' signature is checked. The resulting ActivationDto is discarded; only success matters.
        ''' </summary>
        Public Function IsLicenceXmlValid(ByVal licenceXml As String) As Boolean _
            Implements ILicenceValidator.IsLicenceXmlValid

            Try
                _deserialiser.Deserialise(licenceXml)
            Catch ex As Exception
                Return False
            End Try

            Try
                ' Passes the original text, not the decrypted one. The checker does its own tag
                ' swap before verifying.
                If (Not _sigChecker.CheckSignature(licenceXml)) Then
                    Return False
                End If
            Catch ex As Exception
                Return False
            End Try

            Return True

        End Function

        ''' <summary>
        ''' Any store failure counts as no licence.
        ''' </summary>
        Public Function LicenceExists() As Boolean _
            Implements ILicenceValidator.LicenceExists

            Try
                Return _licStore.FileExists(_licFileName)
            Catch ex As Exception
                Return False
            End Try

        End Function

        ''' <summary>
        ''' A read failure and an invalid licence both give False, so callers cannot tell them
        ''' apart; pair this with LicenceExists when that matters.
        ''' </summary>
        Public Function IsExistingLicenceValid() As Boolean Implements ILicenceValidator.IsExistingLicenceValid

            Dim licenceXml As String

            Try
                licenceXml = _licStore.GetString(_licFileName)
            Catch ex As Exception
                Return False
            End Try

            Return IsLicenceXmlValid(licenceXml)

        End Function

        ''' <summary>
        ''' Same as IsExistingLicenceValid except that the read is awaited; validation itself runs
        ''' synchronously afterwards.
        ''' </summary>
        Public Async Function IsExistingLicenceValidAsync() As Task(Of Boolean) _
            Implements ILicenceValidator.IsExistingLicenceValidAsync

            Dim licenceXml As String

            Try
                licenceXml = Await _licStore.GetStringAsync(_licFileName)
            Catch ex As Exception
                Return False
            End Try

            Return IsLicenceXmlValid(licenceXml)

        End Function

#End Region

    End Class

End Namespace
