' Forms the root of a purchase-order receipt tree: it owns a list of receipt batches and exposes
' that list as its Children. The list is created on first read with this object as its parent. Any
' list assigned later is re-parented here straight away, so it must not be Nothing.
Imports System.Runtime.Serialization
Imports Prilelia.DTO.Base
Imports Prilelia.DTO.Base.Core
Imports Prilelia.DTO.Base.Attributes
Imports System.Xml.Serialization

Namespace Receipts

    <DataContract()>
    Public Class POReceiptBaseDTO
        Inherits MainBusinessDTO

        Private _poreceiptBatchList As POReceiptBatchList

        <DataMember(), DTOField("ReceiptBatches", SpecialProperties.Child)>
        Public Property POReceiptBatchList() As POReceiptBatchList
            Get
                If _poreceiptBatchList Is Nothing Then _poreceiptBatchList = New POReceiptBatchList(Me)
                Return _poreceiptBatchList
            End Get
            Set(value As POReceiptBatchList)
                _poreceiptBatchList = value
                _poreceiptBatchList.SetParent(Me)
            End Set
        End Property

        Public Overrides Property Children As IChildrenList
            Get
                Return POReceiptBatchList
            End Get
            Set(value As IChildrenList)
                Throw New NotImplementedException()
            End Set
        End Property

    End Class

End Namespace
