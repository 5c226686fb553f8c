' Data contracts for the standard licence exchange. Request carries the caller's user, last
' activation and demo duration. Activation returns a persisted user, an activation expiry date and
' a company name. Each class is given an explicit contract Name, so they serialize as
' StandardRequest and StandardActivation rather than under their bare class names.
Imports System.Runtime.Serialization

Namespace Licence.Standard
        <DataContract(Name:="StandardActivation")>
        Public Class Activation
            Inherits ActivationHolder

            <DataMember()>
            Public Property NewPersistedUser As UserDTO
            <DataMember()>
            Public Property ActivationExpiryDate As Date
            <DataMember()>
            Public Property CompanyName As String
            ''' <summary>
            ''' Both classes repeat DataMember on their overrides, so the inherited type and version
            ''' fields are serialized in each contract.
            ''' </summary>
            <DataMember()>
            Public Overrides Property LicenceVersion As Integer
            <DataMember()>
            Public Overrides Property LicenceType As LicenceType
        End Class

        <DataContract(Name:="StandardRequest")>
        Public Class Request
            Inherits RequestHolder

            <DataMember()>
            Public Property LastActivation As String
            <DataMember()>
            Public Property RequestedUserDTO As UserDTO
            <DataMember()>
            Public Property DemoDuration As Integer
            <DataMember()>
            Public Overrides Property LicenceType As LicenceType
            <DataMember()>
            Public Overrides Property LicenceVersion As Integer
        End Class
End Namespace
