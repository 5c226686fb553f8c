' Pairs a master record with its list of AccountCodeDTO children. AccountCodeList is the typed
' collection, and its constructors that take a parent link the list back to its owning
' AccountCodeBaseDTO through SetParent. AccountCodeBaseDTO.SetItems builds such a linked list each
' time the children are replaced.
Imports System.Runtime.Serialization
Imports Prilelia.DTO.Base.Core
Imports Prilelia.DTO.Base.Attributes
Imports Prilelia.IxleVo.Common.Types.Data.Master

Namespace GL
<CollectionDataContract(Namespace:="http://www.vendor.example/IxleVo")> _
Public Class AccountCodeList
    Inherits BusinessListBase(Of AccountCodeDTO)
    Public Sub New(ByVal parent As AccountCodeBaseDTO)
        MyBase.SetParent(parent)
    End Sub
    Public Sub New(ByVal list As IList(Of AccountCodeDTO), ByVal parent As AccountCodeBaseDTO)
        MyBase.New(list)
        MyBase.SetParent(parent)
    End Sub
    ''' <summary>
    ''' Takes the items but sets no parent; use the two-argument constructor when the list belongs
    ''' to a record.
    ''' </summary>
    Public Sub New(ByVal list As IList(Of AccountCodeDTO))
        MyBase.New(list)
    End Sub
    Public Sub New()
    End Sub
End Class

<DataContract(Namespace:="http://www.vendor.example/IxleVo")> _
Public Class AccountCodeBaseDTO
    Inherits MasterRecordBaseDTO(Of AccountCodeDTO, AccountCodeList)

    ''' <summary>
    ''' Replaces the whole child list. The new list is linked to this record as its parent.
    ''' </summary>
    Public Overrides Sub SetItems(ByVal value As IList(Of AccountCodeDTO))
        InternalChildList = New AccountCodeList(value, Me)
    End Sub

End Class
End Namespace
