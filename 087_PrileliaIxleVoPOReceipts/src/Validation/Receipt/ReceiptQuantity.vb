' Checks a purchase order receipt's quantities against its order line and decides whether more is
' still to come. InternalValidate first calls SumTotals to rebuild the receipt's total from its
' detail lines and adds what the order line had already received. ProjectConfig.DA0533 then
' chooses one of two paths: a tolerance check, using a tolerance string supplied by
' DefaultDeliveryTolerance when the line has none, or a plain check against the ordered quantity.
' An over-receipt fails unless the POGDSREC policy allows it. Even then, a subscriber to the
' matching event can reject it through RecMoreThanOutstandingEventArgs.Accept.
Imports Prilelia.API.Framework
Imports Prilelia.IxleVo.Distribution.Types
Imports Prilelia.IxleVo.Distribution.Types.Receipts
Imports Prilelia.IxleVo.Distribution.Types.PurchaseOrders
Imports Prilelia.API.Common.Types
Imports Prilelia.IxleVo.Common.Types.Interfaces
Imports Prilelia.IxleVo.Common.Types
Imports Prilelia.IxleVo.POReceipts.Stock

Namespace Validation.Receipt
    Public Delegate Sub QtyRecMoreThanOutDelegate(ByVal sender As Object, ByVal e As RecMoreThanOutstandingEventArgs)
    Public Delegate Sub QtyRecMoreThanToleranceDelegate(ByVal sender As Object, ByVal e As RecMoreThanOutstandingEventArgs)

    Public Class ReceiptQuantity
        Inherits POReceiptValidator

        ''' <summary>
        ''' Raised only on the path without DA0533, when the new total exceeds the original ordered
        ''' transaction quantity and POGDSREC allows over-receipt.
        ''' </summary>
        Public Event QtyRecMoreThanOutEvent As QtyRecMoreThanOutDelegate
        ''' <summary>
        ''' Raised only on the DA0533 path, when the new total falls outside the positive tolerance
        ''' or the line has status R.
        ''' </summary>
        Public Event QtyRecMoreThanTolerance As QtyRecMoreThanToleranceDelegate
        Private _stProductGroupDAO As ISTProductGroupDAO
        Public Property STProductGroupDAO() As ISTProductGroupDAO
            Get
                Return _stProductGroupDAO
            End Get
            Set(ByVal value As ISTProductGroupDAO)
                _stProductGroupDAO = value
            End Set
        End Property
        ''' <summary>
        ''' Rebuilds TotalQtyReceived from scratch each time; the Reset keeps a repeated validation
        ''' from adding the same lines twice. Each line's transaction quantity is its ReceivedQty.
        ''' Its stock quantity is that amount converted through its order line's TransStockConv,
        ''' with a missing quantity converted as 0.
        ''' </summary>
        Protected Sub SumTotals(ByVal poReceiptDTO As POReceiptDTO)
            With poReceiptDTO
                .TotalQtyReceived.Reset()
                For Each poReceiptDetailDTO As POReceiptDetailDTO In .POReceiptDetailList
                    poReceiptDetailDTO.ReceivedQtyBreakdown.Transaction = poReceiptDetailDTO.ReceivedQty
                    poReceiptDetailDTO.ReceivedQtyBreakdown.Stock = poReceiptDetailDTO.POReceiptDTO.PODetail.TransStockConv.ConvertQty(poReceiptDetailDTO.ReceivedQtyBreakdown.Transaction.GetValueOrDefault(0))
                    .TotalQtyReceived.AddTo(poReceiptDetailDTO.ReceivedQtyBreakdown)
                Next
            End With
        End Sub

        Protected Overrides Function InternalValidate(ByVal poReceiptDTO As POReceiptDTO) As Boolean
            SumTotals(poReceiptDTO)
            With poReceiptDTO
                Dim newTotalQtyReceived As New Quantity
                Dim thisOrderQty As Double = 0
#Region "Quantities for which receipt is being made in this line"
                ' The line's total after this receipt is what the order line had already received
                ' plus this receipt's total, in both units; for example, 4 already received plus 3
                ' now gives 7.
                newTotalQtyReceived.Stock = .PODetail.QtyReceived.Stock + .TotalQtyReceived.Stock
                newTotalQtyReceived.Transaction = .PODetail.QtyReceived.Transaction + .TotalQtyReceived.Transaction
#End Region
#Region "Validations about quantity received over tolerance/outstanding"
                ' Status R marks a finished line. It counts as over tolerance on the DA0533 path,
                ' skips the ordered-quantity check on the other path, and on both paths ends with
                ' MoreToCome set False if it is still unset.
                Dim isDetailClosed As Boolean = .PODetail.Status = "R"
                Dim outstandingOrderBackOrdered As Boolean = isDetailClosed

                If ProjectConfig.DA0533 Then
                    ' A blank line tolerance is replaced by the default and written back onto the
                    ' order line, so the value stays there for any later use.
                    If APIUtils.IsBlank(.PODetail.ReceiptQtyTolerance) Then
                        .PODetail.ReceiptQtyTolerance = DefaultDeliveryTolerance(poReceiptDTO)
                    End If
                    Dim tolerance As New clsTolerance(.PODetail.ReceiptQtyTolerance)
                    If Not isDetailClosed Then
                        ' Over-tolerance is judged in stock units against the original ordered
                        ' quantity; for an open line it becomes True only when the new total lies
                        ' outside the positive tolerance.
                        outstandingOrderBackOrdered = Not tolerance.IsWithinPositiveTolerance(newTotalQtyReceived.Stock.GetValueOrDefault(0), .PODetail.QtyOriginalOrdered.Stock.GetValueOrDefault(0))
                    End If
                    If Not CType(SageConfig, IPolicy).GetBool("POGDSREC") And outstandingOrderBackOrdered Then
                        AddMessage("poreceiptsReceivedQtyOverTolerance")
                        Return False
                    End If
                    If outstandingOrderBackOrdered Then
                        ' Accept starts True, so with no subscriber, or one that leaves it alone,
                        ' the over-receipt is allowed; the event carries the new total in
                        ' transaction units.
                        Dim arg = New RecMoreThanOutstandingEventArgs(poReceiptDTO, newTotalQtyReceived.Transaction.GetValueOrDefault(0), True)
                        RaiseEvent QtyRecMoreThanTolerance(Me, arg)
                        If Not arg.Accept Then
                            AddMessage("poreceiptsReceivedQtyOverTolerance")
                            Return False
                        End If
                    End If
                    'calculate if more to come
                    Dim returnvalue? As Boolean
                    ' These steps give True when the new total reaches the original ordered
                    ' quantity, the line has status R, or the total is within the negative
                    ' tolerance; a missing quantity makes the comparison Nothing, which does not
                    ' satisfy the If below.
                    returnvalue = newTotalQtyReceived.Transaction >= .PODetail.QtyOriginalOrdered.Transaction
                    returnvalue = If(isDetailClosed, True, returnvalue)
                    returnvalue = If(tolerance.IsWithinNegativeTolerance(newTotalQtyReceived.Transaction, .PODetail.QtyOriginalOrdered.Transaction), True, returnvalue)
                    If returnvalue Then
                        SetMoreToCome(poReceiptDTO, False)
                    End If
                Else
                    If Not isDetailClosed Then
                        ' Over-receipt here is measured in transaction units against the original
                        ' ordered quantity; for example, 7 received against 6 ordered takes this
                        ' branch.
                        If newTotalQtyReceived.Transaction > .PODetail.QtyOriginalOrdered.Transaction Then
                            If Not CType(SageConfig, IPolicy).GetBool("POGDSREC") Then
                                AddMessage("poreceiptsReceivedQtyOverOutstanding")
                                Return False
                            End If
                            Dim arg = New RecMoreThanOutstandingEventArgs(poReceiptDTO, newTotalQtyReceived.Transaction.GetValueOrDefault(0), True)
                            RaiseEvent QtyRecMoreThanOutEvent(Me, arg)
                            If Not arg.Accept Then
                                AddMessage("poreceiptsReceivedQtyOverOutstanding")
                                Return False
                            End If
                        End If
                    End If
                    'calculate if more to come
                    Dim returnvalue? As Boolean
                    ' Unlike the DA0533 path, completion here compares against QtyOrdered rather
                    ' than QtyOriginalOrdered and allows no tolerance.
                    returnvalue = newTotalQtyReceived.Transaction >= .PODetail.QtyOrdered.Transaction
                    returnvalue = If(isDetailClosed, True, returnvalue)
                    If returnvalue Then
                        SetMoreToCome(poReceiptDTO, False)
                    End If
                End If
#End Region
            End With
            Return True
        End Function

        ''' <summary>
        ''' Fills MoreToCome only when it has no value yet, so a value already set by the caller
        ''' wins; this validator only ever passes False.
        ''' </summary>
        Private Sub SetMoreToCome(ByVal poreceiptDTO As POReceiptDTO, ByVal moreToCome As Boolean)
            If Not poreceiptDTO.MoreToCome.HasValue Then
                poreceiptDTO.MoreToCome = moreToCome
            End If
        End Sub

        ''' <summary>
        ''' Picks a tolerance in order: the stock item's own DeliveryQtyTolerance, then the
        ''' tolerance of the product group named by the analysis field that the POTOLGROUP policy
        ''' selects (A to F), then the PORECTOLQ policy. A POTOLGROUP value outside A to F leaves
        ''' the analysis code empty and goes straight to the policy default.
        ''' </summary>
        Private Function DefaultDeliveryTolerance(ByVal poreceiptDTO As POReceiptDTO) As String
            With poreceiptDTO
                Dim deliveryTolerance As String = String.Empty
                If TypeOf .BoughtItem Is STStockPODTO Then
                    deliveryTolerance = CType(.BoughtItem, STStockPODTO).DeliveryQtyTolerance
                End If
                If APIUtils.IsBlank(deliveryTolerance) Then
                    'If it's a stock item from the PO line extract the analysis code
                    Dim analysisCode As String = String.Empty
                    Dim sProcess As String = CType(SageConfig, IPolicy).GetString("POTOLGROUP").TrimEnd()
                    Select Case sProcess
                        Case "A"
                            analysisCode = .BoughtItem.AnalysisA
                        Case "B"
                            analysisCode = .BoughtItem.AnalysisB
                        Case "C"
                            analysisCode = .BoughtItem.AnalysisC
                        Case "D"
                            analysisCode = .BoughtItem.AnalysisD
                        Case "E"
                            analysisCode = .BoughtItem.AnalysisE
                        Case "F"
                            analysisCode = .BoughtItem.AnalysisF
                    End Select
                    If Not APIUtils.IsBlank(analysisCode) Then
                        'The analysis code takes precedence
                        Dim deliveryQtyTolerance As String = STProductGroupDAO.GetDeliveryQtyTolerance(analysisCode)
                        ' Only Nothing falls through to the default; any other string from the
                        ' DAO, blank included, is returned as the tolerance.
                        If deliveryQtyTolerance IsNot Nothing Then
                            Return deliveryQtyTolerance
                        End If
                    End If
                    'Default tolerance
                    Return CType(SageConfig, IPolicy).GetString("PORECTOLQ")
                Else
                    Return deliveryTolerance
                End If
            End With
        End Function

    End Class

    ''' <summary>
    ''' Carries the receipt, its new total in transaction units and an Accept flag that handlers
    ''' clear to reject the over-receipt; the parameterless constructor leaves Accept False and the
    ''' receipt Nothing.
    ''' </summary>
    Public Class RecMoreThanOutstandingEventArgs
        Inherits EventArgs
        Private _poReceiptDTO As POReceiptDTO
        Private _accept As Boolean
        Private _totalReceivedQty As Double
        Public Sub New(ByVal poReceiptDTO As POReceiptDTO, ByVal totalReceivedQty As Double, ByVal accept As Boolean)
            _poReceiptDTO = poReceiptDTO
            _totalReceivedQty = totalReceivedQty
            _accept = accept
        End Sub
        Public Property POReceiptDTO() As POReceiptDTO
            Get
                Return _poReceiptDTO
            End Get
            Set(ByVal Value As POReceiptDTO)
                _poReceiptDTO = Value
            End Set
        End Property
        Public Property Accept() As Boolean
            Get
                Return _accept
            End Get
            Set(ByVal Value As Boolean)
                _accept = Value
            End Set
        End Property
        Public Property TotalReceivedQty() As Double
            Get
                Return _totalReceivedQty
            End Get
            Set(ByVal Value As Double)
                _totalReceivedQty = Value
            End Set
        End Property
        Public Sub New()
        End Sub
    End Class

End Namespace
