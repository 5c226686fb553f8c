' Builds a tree of serialisable metadata. GroupMetaData describes one transaction level's group
' and carries its DTO type across serialisation as an assembly-qualified name. MetaDataDefinition
' is a keyed list of MetaDataField, stored in a DTOFieldList inside SerialisableKeyedCollection.
' It also owns lists that are created on first read: groups keyed by level, list properties and
' complex properties. It holds a string-keyed ArrayMetaDataList and discontinued properties. Each
' ArrayMetaData holds its own nested MetaDataDefinition, so definitions can nest to any depth.
Option Strict On
Option Explicit On 
Option Infer Off

Imports System.Collections.Generic
Imports System.Collections.ObjectModel
Imports System.Runtime.Serialization

Namespace MetaData

    ''' <summary>
    ''' Represents a group or transational level (note top level currently HEADER, not 0)
    ''' </summary>
    <DataContract([Namespace]:="http://www.contracts.example")>
    Public Class GroupMetaData
        Private _Level As Integer
        <DataMember()>
        Public Property Level As Integer
            Get
                Return _Level
            End Get
            Set(value As Integer)
                _Level = value
            End Set
        End Property

        Private _TypeName As String
        <DataMember()>
        Public Property TypeName As String
            Get
                Return _TypeName
            End Get
            Set(value As String)
                _TypeName = value
            End Set
        End Property

        Private _Description As String
        <DataMember()>
        Public Property Description As String
            Get
                Return _Description
            End Get
            Set(value As String)
                _Description = value
            End Set
        End Property

        ''' <summary>
        ''' Serialised in place of DTOType, which is not a data member. Only the DTOType setter
        ''' writes it, so a group whose type was never set serialises it as Nothing.
        ''' </summary>
        <DataMember()>
        Friend Property AssemblyQualifiedName As String

        ''' <summary>
        ''' Not serialised; OnDeserialized rebuilds it from AssemblyQualifiedName.
        ''' </summary>
        Private _dtoType As Type
        Public Property DTOType As Type
            Get
                Return _dtoType
            End Get
            Set(value As Type)
                _dtoType = value
                ' dtoType must not be Nothing, because its name is read here. Setting both values
                ' together keeps the serialised name in step with the type.
                Me.AssemblyQualifiedName = _dtoType.AssemblyQualifiedName
            End Set
        End Property


        ''' <summary>
        ''' Goes through the DTOType setter rather than the field, so AssemblyQualifiedName is
        ''' filled in as well, and dtoType must be non-Nothing.
        ''' </summary>
        Public Sub New(level As Integer, typeName As String, description As String, dtoType As Type)
            _Level = level
            _TypeName = typeName
            _Description = description
            Me.DTOType = dtoType
        End Sub

        Public Sub New()

        End Sub

        <OnDeserialized>
        Friend Sub OnDeserialized(context As StreamingContext)
            ' Type.GetType returns Nothing when the name cannot be resolved, for example when its
            ' assembly cannot be loaded; DTOType is then left Nothing.
            If Me.AssemblyQualifiedName IsNot Nothing Then _dtoType = Type.GetType(Me.AssemblyQualifiedName)
        End Sub

    End Class

    ''' <summary>
    ''' Keyed (by type) collection for group data. A group contains fields of the same group level
    ''' </summary>
    <DataContract([Namespace]:="http://www.contracts.example")>
    Public Class MetaDataDefinitionList
        Inherits _
            SerialisableKeyedCollection(Of MetaDataField, String, DTOFieldList)

        ''' <summary>
        ''' ArrayMetaData.DebugMe calls this on its nested definition, and MetaDataDefinition
        ''' overrides it with another empty body, so that call currently does nothing.
        ''' </summary>
        Public Overridable Sub DebugMe()


        End Sub

  
    End Class

    ''' <summary>
    ''' Holds meta data for each group (by group type name) for a transaction level.
    ''' In IDviewer reality you need to get a list of all group metadatafields for a particular type and 
    ''' </summary>
    <DataContract([Namespace]:="http://www.contracts.example")>
    Public Class MetaDataDefinition
        Inherits MetaDataDefinitionList


        Private _ID As String
        <DataMember()>
        Public Property ID As String
            Get
                Return _ID
            End Get
            Set(value As String)
                _ID = value
            End Set
        End Property

        ''' <summary>
        ''' The Friend field, not the read-only property, is the data member. It stays Nothing until
        ''' TransactionGroups is first read, and an untouched definition serialises it as Nothing.
        ''' </summary>
        <DataMember()> Friend _transactionGroups As GroupMetaDataList

        ''' <summary>
        ''' Keyed by GroupMetaData.Level, so adding a second group with a level already present
        ''' throws.
        ''' </summary>
        Public ReadOnly Property TransactionGroups As GroupMetaDataList
            Get
                If _transactionGroups Is Nothing Then
                    _transactionGroups = New GroupMetaDataList
                End If
                Return _transactionGroups
            End Get
        End Property

        <DataMember()> Friend _listProperties As MetaDataDefinitionList
        ''' <summary>
        ''' Typed as MetaDataDefinitionList rather than MetaDataDefinition, so these entries hold
        ''' fields only, with no groups or arrays of their own.
        ''' </summary>
        Public ReadOnly Property ListProperties As MetaDataDefinitionList
            Get
                If _listProperties Is Nothing Then
                    _listProperties = New MetaDataDefinitionList
                End If
                Return _listProperties
            End Get
        End Property


        <DataMember()> Friend _complexProperties As MetaDataDefinitionList
        Public ReadOnly Property ComplexProperties As MetaDataDefinitionList
            Get
                If _complexProperties Is Nothing Then
                    _complexProperties = New MetaDataDefinitionList
                End If
                Return _complexProperties
            End Get
        End Property

        ''' <summary>
        ''' Unlike the lists above, this one is not created on demand: it stays Nothing until
        ''' assigned, so readers must check for Nothing.
        ''' </summary>
        Private _ArrayMetaDataList As ArrayMetaDataList
        <DataMember()>
        Public Property ArrayMetaDataList As ArrayMetaDataList
            Get
                Return _ArrayMetaDataList
            End Get
            Set(value As ArrayMetaDataList)
                _ArrayMetaDataList = value
            End Set
        End Property

        Public Overrides Sub DebugMe()


        End Sub

        ''' <summary>
        ''' Also not created on demand; it stays Nothing until assigned.
        ''' </summary>
        Private _DiscontinuedProperties As List(Of DiscontinuedProperty)
        <DataMember()>
        Public Property DiscontinuedProperties As List(Of DiscontinuedProperty)
            Get
                Return _DiscontinuedProperties
            End Get
            Set(value As List(Of DiscontinuedProperty))
                _DiscontinuedProperties = value
            End Set
        End Property
    End Class

    ''' <summary>
    ''' There is one arraymetadata per arraykey
    ''' </summary>
    <DataContract([Namespace]:="http://www.contracts.example")>
    Public Class ArrayMetaData
        ''' <summary>
        ''' ArrayMetaDataList files the item under this value when it is added. Changing it
        ''' afterwards does not re-key the collection, so a lookup by the new value fails.
        ''' </summary>
        Private _Key As String
        <DataMember()>
        Public Property Key As String
            Get
                Return _Key
            End Get
            Set(value As String)
                _Key = value
            End Set
        End Property

        ''' <summary>
        ''' Each ArrayMetaData owns a whole nested MetaDataDefinition, created on first read of the
        ''' property like the lists above.
        ''' </summary>
        <DataMember()> Friend _metaDataDefinition As MetaDataDefinition
        Private _Level As Integer

        <DataMember()>
        Public Property Level() As Integer
            Get
                Return _Level
            End Get
            Set(value As Integer)
                _Level = value
            End Set
        End Property

        Public ReadOnly Property MetaDataDefinition As MetaDataDefinition
            Get
                If _metaDataDefinition Is Nothing Then
                    _metaDataDefinition = New MetaDataDefinition
                End If
                Return _metaDataDefinition
            End Get
        End Property


        ''' <summary>
        ''' Reading MetaDataDefinition here creates the nested definition if it was Nothing.
        ''' </summary>
        Public Overridable Sub DebugMe()
            Me.MetaDataDefinition.DebugMe()

        End Sub

    End Class

    ''' <summary>
    ''' Holds all the array metadata for a group type for one transaction level
    ''' </summary>
    <CollectionDataContract([Namespace]:="http://www.contracts.example")>
    Public Class ArrayMetaDataList
        Inherits KeyedCollection(Of String, ArrayMetaData)

        ''' <summary>
        ''' An item whose Key is Nothing is still added to the list but cannot be found by key.
        ''' </summary>
        Protected Overloads Overrides Function GetKeyForItem(item As ArrayMetaData) As String
            Return item.Key
        End Function

        <System.Xml.Serialization.XmlIgnore()>
        Default Public Overloads ReadOnly Property Item(key As String) As ArrayMetaData
            Get
                ' Checked first so that a missing key throws KeyNotFoundException with the key in
                ' its message.
                If Me.Contains(key) = False Then
                    Throw New KeyNotFoundException(String.Format("Arraypropertykey id {0} not found on list", key))
                End If

                Return MyBase.Item(key)
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Keyed by an Integer level. Because the indexer below takes an Integer key, gl(0) looks up
    ''' the group whose Level is 0, not the first item, and throws if there is no such group.
    ''' </summary>
    <CollectionDataContract([Namespace]:="http://www.contracts.example")>
    Public Class GroupMetaDataList
        Inherits KeyedCollection(Of Integer, GroupMetaData)

        ''' <summary>
        ''' Level is read when a group is added, so changing a group's Level afterwards leaves it
        ''' filed under the old level.
        ''' </summary>
        Protected Overloads Overrides Function GetKeyForItem(item As GroupMetaData) As Integer
            Return item.Level
        End Function

        <System.Xml.Serialization.XmlIgnore()>
        Default Public Overloads ReadOnly Property Item(key As Integer) As GroupMetaData
            Get
                If Me.Contains(key) = False Then
                    Throw New KeyNotFoundException(String.Format("Metagroup id {0} not found on list", key))
                End If

                Return MyBase.Item(key)
            End Get
        End Property
    End Class

End Namespace
