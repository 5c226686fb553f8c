' Declares a licence service that returns a licence data DTO and exposes standard and enterprise
' product codes. It also declares the licence status and licence type enums, which are data
' contracts so they can cross a service boundary.
Imports System.Runtime.Serialization


Namespace Licence
Public Interface ILicenceService

    Function GetLicenceDTO() As LicenceDataDTO

    ReadOnly Property ProductCode() As String

    ReadOnly Property EnterpriseProductCode() As String

End Interface

''' <summary>
''' Each member is marked EnumMember, so the data contract serializer writes the value by its name.
''' </summary>
<DataContract()>
Public Enum LicenceStatus
    <System.Runtime.Serialization.EnumMember>
    [Error]
    <System.Runtime.Serialization.EnumMember>
    Ok
    <System.Runtime.Serialization.EnumMember>
    Warning
End Enum

<DataContract()>
Public Enum LicenceType
    <System.Runtime.Serialization.EnumMember>
    Standard
    <System.Runtime.Serialization.EnumMember>
    Enterprise
    <System.Runtime.Serialization.EnumMember>
    TSCitrix
    <System.Runtime.Serialization.EnumMember>
    Demo
    <System.Runtime.Serialization.EnumMember>
    UnrestrictedDemo     'Replaces Enterprise Trial, but allows trialling of all other features
End Enum
End Namespace
