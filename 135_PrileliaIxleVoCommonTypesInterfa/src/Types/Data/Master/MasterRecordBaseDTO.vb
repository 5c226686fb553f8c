Imports System.Runtime.Serialization
Imports Prilelia.DTO.Base.Core

Namespace Global.Prilelia.IxleVo.Common.Types.Data.Master
    ''' <summary>
    ''' The save options and counts of a block of master records.
    ''' </summary>
    Public Interface IMasterRecordBase
        ''' <summary>
        ''' Read by MasterRecordDTO.DoLowContention, which saves each record in a transaction of its
        ''' own when this is set.
        ''' </summary>
        Property LowContention As Boolean
        ReadOnly Property RecordsAdded As Integer
        ReadOnly Property RecordsUpdated As Integer
        ''' <summary>
        ''' Counts saved items only: added ones plus changed ones.
        ''' </summary>
        ReadOnly Property RecordsSaved As Integer
    End Interface

    Public Interface IMasterRecordBase(Of TDTO)
        Inherits IMasterRecordBase
        ReadOnly Property Items As IList(Of TDTO)
        ''' <summary>
        ''' Validate every item before any is saved.
        ''' </summary>
        Property Prevalidate As Boolean
        ''' <summary>
        ''' When set, the items are saved to each of these companies.
        ''' </summary>
        Property Companies As List(Of String)
        ''' <summary>
        ''' Save options stored with the DTO. Their effect lies in the saving code, not here.
        ''' </summary>
        Property ValidateDirtyOnly As Boolean
        Property IgnoreExistingValues As Boolean
    End Interface

    ''' <summary>
    ''' A block of master records of one company, saved together. The items are held in
    ''' InternalChildList, which subclasses build in SetItems.
    ''' </summary>
    <DataContract(IsReference:=True)>
    Public MustInherit Class MasterRecordBaseDTO(Of TDTO As MasterRecordDTO, TList As {BusinessListBase(Of TDTO), New})
        Inherits Data.CompanyBusinessDTO
        Implements IMasterRecordBase(Of TDTO)

        ''' <summary>
        ''' Created on first use by InternalChildList, unless the setter or deserialization assigns
        ''' it first.
        ''' </summary>
        Private _internalChildList As TList

        ''' <summary>
        ''' A DataMember, so the items travel with the DTO even though the property is Protected.
        ''' </summary>
        <DataMember()>
        Protected Property InternalChildList As TList
            Get
                If _internalChildList Is Nothing Then
                    ' A new list is given this DTO as its parent at once, so items added later can
                    ' reach the DTO through it.
                    _internalChildList = New TList()
                    _internalChildList.SetParent(Me)
                End If
                Return _internalChildList
            End Get
            Set(value As TList)
                ' A list assigned here is not given a parent; SetItemsParent links it.
                _internalChildList = value
            End Set
        End Property

        ''' <summary>
        ''' Subclasses fill InternalChildList with the given items and call SetItemsParent.
        ''' </summary>
        Public MustOverride Sub SetItems(value As IList(Of TDTO))

        ''' <summary>
        ''' Links the list and each of the given items to this DTO.
        ''' </summary>
        Protected Sub SetItemsParent(value As IList(Of TDTO))
            ' Parents run in a chain: items to the list, list to this DTO. MasterRecordDTO.BaseDTO
            ' follows this chain through ParentList.Parent.
            InternalChildList.SetParent(Me)
            ' Each item is cast to IEditableBusinessObject, so an item that does not implement it
            ' throws InvalidCastException.
            For Each item As IEditableBusinessObject In value
                item.SetParent(InternalChildList)
            Next
        End Sub

        Public ReadOnly Property Items As IList(Of TDTO) Implements IMasterRecordBase(Of TDTO).Items
            Get
                ' Returns the live list, not a copy. The counts below are taken from it on each
                ' read.
                Return InternalChildList
            End Get
        End Property

        Public Overrides Property Children As IChildrenList
            Get
                Return InternalChildList
            End Get
            Set(value As IChildrenList)
                ' DirectCast throws InvalidCastException when the value is not a TList.
                InternalChildList = DirectCast(value, TList)
            End Set
        End Property

        <DataMember()> Public Property Prevalidate As Boolean Implements IMasterRecordBase(Of TDTO).Prevalidate
        ''' <summary>
        ''' Nothing unless set. When set, the items go to each company listed.
        ''' </summary>
        <DataMember()> Public Property Companies As List(Of String) Implements IMasterRecordBase(Of TDTO).Companies
        <DataMember()> Public Property ValidateDirtyOnly As Boolean Implements IMasterRecordBase(Of TDTO).ValidateDirtyOnly
        <DataMember()> Public Property IgnoreExistingValues As Boolean Implements IMasterRecordBase(Of TDTO).IgnoreExistingValues
        <DataMember()> Public Property LowContention As Boolean Implements IMasterRecordBase.LowContention

        Public ReadOnly Property RecordsAdded As Integer Implements IMasterRecordBase.RecordsAdded
            Get
                ' Uses each item's Change. For example, one new saved item, one existing saved
                ' item and one unsaved item give Added 1, Updated 1 and Saved 2.
                Return Items.Where(Function(x) x.Change = DTOChange.Added).Count()
            End Get
        End Property

        Public ReadOnly Property RecordsUpdated As Integer Implements IMasterRecordBase.RecordsUpdated
            Get
                Return Items.Where(Function(x) x.Change = DTOChange.Changed).Count()
            End Get
        End Property

        Public ReadOnly Property RecordsSaved As Integer Implements IMasterRecordBase.RecordsSaved
            Get
                Return RecordsAdded + RecordsUpdated
            End Get
        End Property
    End Class
End Namespace
