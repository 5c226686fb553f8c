' Accepts enterprise licence XML only when the injected general validator passes it, it
' deserialises to an activation object, and that object's enterprise activation has not passed its
' offline expiry date. The general check runs first, so XML it rejects is never deserialised. Any
' exception from either step yields False instead of propagating.
Imports Prilelia.Lic.Api.Common
Imports Prilelia.Lic.Api.Common.Serialisation

Namespace Enterprise
    Public Class EnterpriseLicenceValidator
        Implements IEnterpriseLicenceValidator

        Private ReadOnly _deserialiser As IDeserialise(Of Prilelia.Licence.Online.Types.ActivationDto)
        Public ReadOnly Property InnerValidator As ILicenceValidator Implements IEnterpriseLicenceValidator.InnerValidator

        Public Sub New(licValidator As ILicenceValidator, deserialiser As IDeserialise(Of Prilelia.Licence.Online.Types.ActivationDto))
            _InnerValidator = licValidator
            _deserialiser = deserialiser
        End Sub

        Public Function IsEnterpiseLicenceXmlValid(licenceXml As String) As Boolean Implements IEnterpriseLicenceValidator.IsEnterpiseLicenceXmlValid
            Try
                If Not InnerValidator.IsLicenceXmlValid(licenceXml) Then
                    Return False
                End If

                Dim deserialisedXml = _deserialiser.Deserialise(licenceXml)

                ' The expiry is compared against the local date with no time part, so an expiry
                ' equal to today's date still passes and yesterday's fails.
                If deserialisedXml IsNot Nothing AndAlso
                    deserialisedXml.EnterpriseActivation IsNot Nothing AndAlso
                    Not deserialisedXml.EnterpriseActivation.OfflineActivationExpiryDate < Now.Date Then

                    Return True
                End If
            Catch ex As Exception
                Return False
            End Try
            Return False
        End Function
    End Class
End Namespace
