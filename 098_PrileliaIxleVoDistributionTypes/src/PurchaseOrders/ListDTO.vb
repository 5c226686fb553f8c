' Purchase-order data carriers live here: a flat browse row serialized through its DataMember
' properties, a base DTO that exposes a list of order headers as its children, and two typed lists
' for headers and detail lines. Each list's public constructor calls SetParent, tying it to its
' owning DTO. Both owning DTOs create their list lazily on first read and return it from Children,
' whose setter throws.
Imports System.Runtime.Serialization

Namespace PurchaseOrders

<DataContract>
<Prilelia.DTO.Base.Attributes.DTOType("Purchase Order Browse")>
Public Class POOrderBrowseDTO

    <DataMember>
    Public Property Supplier As String

    <DataMember>
    Public Property PONumber As String

    <DataMember>
    Public Property OrderLineNo As String

    <DataMember>
    Public Property WareHouse As String

    <DataMember>
    Public Property Product As String

    <DataMember>
    Public Property OutstandingQty As Double

    <DataMember>
    Public Property Description As String

    <DataMember>
    Public Property LongDescription As String

    <DataMember>
    Public Property Status As String


End Class

Public Class POOrderBaseDTO : Inherits Prilelia.DTO.Base.MainBusinessDTO

    Private _poOrderList As POOrderList

    <Prilelia.DTO.Base.Attributes.DTOField("PurchaseOrders", Prilelia.DTO.Base.Attributes.SpecialProperties.ChildrenList)>
    Public ReadOnly Property POOrderList As POOrderList
        Get
            ' The list is built once, with this DTO as parent, so every later read returns the
            ' same instance.
            If _poOrderList Is Nothing Then
                _poOrderList = New POOrderList(Me)
            End If
            Return _poOrderList
        End Get
    End Property

    Public Overrides Property Children As Prilelia.DTO.Base.Core.IChildrenList
        Get
            ' Base-class code that walks Children therefore sees the order-header list.
            Return POOrderList
        End Get
        Set(value As Prilelia.DTO.Base.Core.IChildrenList)
            ' Children cannot be replaced; callers must work through the existing list.
            Throw New System.NotImplementedException()
        End Set
    End Property

End Class

Public Class POOrderList
    Inherits Prilelia.DTO.Base.Core.BusinessListBase(Of POOrderDTO)

    ''' <summary>
    ''' This constructor sets no parent.
    ''' </summary>
    Protected Sub New()
        ' require use of factory methods
    End Sub

    Public Sub New(parent As POOrderBaseDTO)
        ' The list is bound to its owner at construction; POOrderList on the base DTO is the
        ' caller that passes Me.
        SetParent(parent)
    End Sub

End Class


Public Class PODetailDTOList : Inherits Prilelia.DTO.Base.Core.BusinessListBase(Of PODetailDTO)

    Public Sub New(parent As POOrderDTO)
        ' POOrderDTO.PODetailDTOList calls this with the header itself, so detail lines are owned
        ' by their order.
        SetParent(parent)
    End Sub

    Protected Sub New()
    End Sub

End Class

End Namespace
