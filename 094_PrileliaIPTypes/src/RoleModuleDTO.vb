' Extends PrileliaRoleModuleInterface with field-permission and audit options, range permissions
' and allowed restriction data. Only the three flags are data members; RangePermissions and
' RVSAllowedData are not marked, so they are left out over a data contract. PermissionsByField
' combines the service flag with the UserAccessLevel that the base class provides.
' RangePermissionsList is a keyed collection of BusinessRanges looked up by RangeName.
Imports System.Collections.ObjectModel
Imports System.Runtime.Serialization

<DataContract(Namespace:="http://www.prilelia.co.uk")> _
Public Class RoleModuleDTO
    Inherits PrileliaRoleModuleInterface

#Region " Declarations "
    Private _servicePermissionsByField As Boolean
    Private _IsHeaderAuditEnabled As Boolean
    Private _IsDetailAuditEnabled As Boolean

    Private _rangePermissions As RangePermissionsList

    Private _rvsAllowedData As RVSServiceAllowedDataInterface
    'Public 
#End Region

#Region " Properties "

    <DataMember()> _
    Public Property ServicePermissionsByField() As Boolean
        Get
            Return _servicePermissionsByField
        End Get
        Set(ByVal value As Boolean)
            _servicePermissionsByField = value
        End Set
    End Property

    'This will be used to check whether header table is used for audit logging or not - Note - Avoid using independtly
    <DataMember()> _
    Public Property IsHeaderAuditEnabled As Boolean
        Get
            Return _IsHeaderAuditEnabled
        End Get
        Set(ByVal value As Boolean)
            _IsHeaderAuditEnabled = value
        End Set
    End Property

    'This will be used to check whether detail table is used for audit logging or not - Note - Avoid using independtly
    <DataMember()> _
    Public Property IsDetailAuditEnabled As Boolean
        Get
            Return _IsDetailAuditEnabled
        End Get
        Set(ByVal value As Boolean)
            _IsDetailAuditEnabled = value
        End Set
    End Property

#Region " Methods "

    Public ReadOnly Property PermissionsByField() As Boolean
        Get
            ' True only when the service allows field permissions and the user's level is
            ' FieldLevel. For example, a FieldLevel user on a service with the flag off gets
            ' False.
            Return (Me.ServicePermissionsByField AndAlso Me.UserAccessLevel = UserAccessLevel.FieldLevel)
        End Get
    End Property

#End Region

#Region " Events "

    Public Property RangePermissions As RangePermissionsList
        Get
            Return _rangePermissions
        End Get
        Set(ByVal value As RangePermissionsList)
            _rangePermissions = value
        End Set
    End Property

    Public Property RVSAllowedData() As RVSServiceAllowedDataInterface
        Get
            Return (_rvsAllowedData)
        End Get
        Set(ByVal Value As RVSServiceAllowedDataInterface)
            _rvsAllowedData = Value
        End Set
    End Property

#End Region
#End Region

End Class

''' <summary>
''' Lookups by key use the default string comparer, so they are case-sensitive.
''' </summary>
Public Class RangePermissionsList
    Inherits KeyedCollection(Of String, BusinessRanges)

    Protected Overrides Function GetKeyForItem(ByVal item As BusinessRanges) As String
        ' KeyedCollection calls this to index each item, so adding a second item with the same
        ' RangeName throws ArgumentException. Changing an item's RangeName after it is added does
        ' not update its key unless ChangeItemKey is called.
        Return item.RangeName
    End Function

End Class
