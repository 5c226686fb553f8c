' Wraps a purchase order detail DTO and derives two read values from it for display: the quantity
' still to receive and a one-letter line type code.
Imports Prilelia.IxleVo.Distribution.Types.PurchaseOrders
Public Class ExtendedPODetailDTO
    Private _poDetailDTO As PODetailDTO
    Public Sub New(dto As PODetailDTO)
        _poDetailDTO = dto
    End Sub
    Public Property PODetailDTO As PODetailDTO
        Get
            Return _poDetailDTO
        End Get
        Set(value As PODetailDTO)
            _poDetailDTO = value
        End Set
    End Property
    Public Property OutStandingQty As Double
        Get
            ' Unset ordered or received quantities count as zero, so ordered 10 and received 4
            ' gives 6, while 4 received against nothing ordered gives -4.
            Return CDbl(PODetailDTO.QtyOrdered.Transaction.GetValueOrDefault(0) - PODetailDTO.QtyReceived.Transaction.GetValueOrDefault(0))
        End Get
        Set(value As Double)

        End Set
    End Property

    Public Property ItemType As String
        Get
            ' Product lines give "P", service lines give "S", and any other line type gives an
            ' empty string.
            Select Case PODetailDTO.OrderLineType
                Case PODetailDTO.eOrderLineType.Product : Return "P"
                Case PODetailDTO.eOrderLineType.Service : Return "S"
                Case Else : Return String.Empty
            End Select
        End Get
        Set(value As String)

        End Set
    End Property
End Class
