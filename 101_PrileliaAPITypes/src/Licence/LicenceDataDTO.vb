Imports System.Runtime.Serialization

Namespace Licence
''' <summary>
''' The result of a licence check for one product code: the licence details and whether the product
''' may be used.
''' </summary>
<DataContract()>
Public Class LicenceDataDTO
    Inherits LicenceInfo

    <DataMember()>
    Public Property IsLicenced As Boolean
    <DataMember()>
    Public Property AllowedUsersCount As Integer
    ''' <summary>
    ''' Why the product is not licensed; Nothing when it is.
    ''' </summary>
    Public Property LastError As LicenceError

    Public ReadOnly Property IsDemoLicence As Boolean
        Get
            Return LicenceType = LicenceType.Demo
        End Get
    End Property

End Class
End Namespace
