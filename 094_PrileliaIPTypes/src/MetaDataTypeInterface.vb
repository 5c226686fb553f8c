' Describes a metadata type by its name, description and owning service, the restriction headers
' available for it, and further metadata types used as lookups. Lookups hold the same class, so
' they can nest to any depth. Both list getters create an empty list on demand.
Imports System.Collections.Generic

<Serializable()> _
Public Class MetaDataTypeInterface

    'Private 
    Private _MetaDataType As String
    Private _Description As String
    Private _ParentService As String
    Private _availableRestrictions As List(Of RVSHeaderDTO)
    Private _lookupTypes As List(Of MetaDataTypeInterface)
    'Public
    Public Property MetaDataType() As String
        Get
            Return _MetaDataType
        End Get
        Set(ByVal Value As String)
            _MetaDataType = Value
        End Set
    End Property

    Public Property Description() As String
        Get
            Return _Description
        End Get
        Set(ByVal Value As String)
            _Description = Value
        End Set
    End Property

    Public Property ParentService() As String
        Get
            Return _ParentService
        End Get
        Set(ByVal Value As String)
            _ParentService = Value
        End Set
    End Property

    ''' <summary>Available Restrictions for the current metadata type</summary>
    Public Property AvailableRestrictions As List(Of RVSHeaderDTO)
        Get
            ' A Nothing list, whether never set or set to Nothing, is replaced with a new empty
            ' one on read. The getter therefore never returns Nothing, and callers can Add without
            ' a null check.
            If _availableRestrictions Is Nothing Then
                _availableRestrictions = New List(Of RVSHeaderDTO)()
            End If
            Return _availableRestrictions
        End Get
        Set(ByVal value As List(Of RVSHeaderDTO))
            _availableRestrictions = value
        End Set
    End Property

    Public Property LookupTypes As List(Of MetaDataTypeInterface)
        Get
            ' Created on demand in the same way, so reading LookupTypes never yields Nothing.
            If _lookupTypes Is Nothing Then
                _lookupTypes = New List(Of MetaDataTypeInterface)()
            End If
            Return _lookupTypes
        End Get
        Set(ByVal value As List(Of MetaDataTypeInterface))
            _lookupTypes = value
        End Set
    End Property
#Region " Methods "

#End Region

#Region " Events "

#End Region

End Class
