' Links a master record to its cost-centre children. CostCentreList is the typed collection of
' CostCentreDTO items; when a parent is supplied, SetParent attaches it.
' CostCentreBaseDTO.SetItems always wraps the incoming items in a new list that names this record
' as the parent.
Imports System.Runtime.Serialization
Imports Prilelia.DTO.Base.Core
Imports Prilelia.DTO.Base.Attributes
Imports Prilelia.IxleVo.Common.Types.Data.Master

Namespace GL
<CollectionDataContract(Namespace:="http://www.vendor.example/IxleVo")> _
Public Class CostCentreList
    Inherits BusinessListBase(Of CostCentreDTO)
    Public Sub New(ByVal parent As CostCentreBaseDTO)
        MyBase.SetParent(parent)
    End Sub
    Public Sub New(ByVal list As IList(Of CostCentreDTO), ByVal parent As CostCentreBaseDTO)
        MyBase.New(list)
        MyBase.SetParent(parent)
    End Sub
    Public Sub New(ByVal list As IList(Of CostCentreDTO))
        MyBase.New(list)
    End Sub
    ''' <summary>
    ''' Sets no parent and passes no items to the base.
    ''' </summary>
    Public Sub New()
    End Sub
End Class

<DataContract(Namespace:="http://www.vendor.example/IxleVo")> _
Public Class CostCentreBaseDTO
    Inherits MasterRecordBaseDTO(Of CostCentreDTO, CostCentreList)

    ''' <summary>
    ''' Replaces the whole child list. The new list is linked to this record as its parent.
    ''' </summary>
    Public Overrides Sub SetItems(ByVal value As IList(Of CostCentreDTO))
        InternalChildList = New CostCentreList(value, Me)
    End Sub

End Class
End Namespace
