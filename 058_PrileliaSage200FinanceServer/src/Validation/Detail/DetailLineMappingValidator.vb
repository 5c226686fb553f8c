' Maps the detail DTOs of a purchase order DTO onto the Sage POP order or return lines held in the
' order's SageObject. For a new order, each child gets a freshly created line of its type, with
' the header's analysis codes copied onto it. For an existing order, each Sage line is matched by
' 1-based LineNumber to a child and its type is checked. Any Sage line no child claims goes
' through a missing-lines warning and may be recorded as a deleted child. Children left neither
' matched nor deleted then get new lines. The user's warning choice comes back through
' OnWarningIgnored into _orderDto, so that field must be set before any mapping runs.
Imports Prilelia.Sage200.Server.Validation
Imports Prilelia.DTO.Base
Imports Prilelia.Sage200.Finance.Server.POP
Imports Sage.Accounting.Application
Imports Prilelia.Sage200.Finance.Server.Stock
Imports Prilelia.Sage200.Finance.Server.Types.PurchaseOrder.Detail
Imports Prilelia.Sage200.Finance.Server.Types.PurchaseOrder.Header
Imports Prilelia.Sage200.Finance.Server.Types.OrderProcessing.Detail
Imports Prilelia.Sage200.Finance.Server.Types.OrderProcessing.Header
Imports Prilelia.Sage200.Server.Types
Imports Sage.Accounting.POP
Imports Sage.Accounting.OrderProcessing
Imports Sage.Accounting.Common
Imports Sage.Accounting.Common.Extensions
Imports Sage.ObjectStore
Imports Sage.Accounting.PersistentObjects

Namespace Prilelia.Sage200.Finance.Server.Validation.Detail

    ''' <summary>
    ''' Subclasses supply the concrete detail DTO through GetDetailDto; everything else, including
    ''' warning handling, is shared here.
    ''' </summary>
    Public MustInherit Class DetailLineMappingValidator
        Inherits DTOWarningValidator(Of PurchaseOrderDTOBase)


#Region "Properties"

        Private _purchaseOrderSDAO As IPurchaseOrderSDAO
        Private _stockSDAO As IStockSDAO
        ''' <summary>
        ''' Resolved lazily from InstancesManager by registration name on first read; the setter
        ''' lets a caller inject an instance, and assigning Nothing makes the next read resolve
        ''' again.
        ''' </summary>
        Property PurchaseOrderSDAO As IPurchaseOrderSDAO
            Get
                If _purchaseOrderSDAO Is Nothing Then
                    _purchaseOrderSDAO = Prilelia.Sage200.Server.InstancesManager.Resolve(Of IPurchaseOrderSDAO)("IPurchaseOrderSDAO")
                End If

                Return _purchaseOrderSDAO
            End Get
            Set(value As IPurchaseOrderSDAO)
                _purchaseOrderSDAO = value
            End Set
        End Property

        ''' <summary>
        ''' Same lazy resolution as PurchaseOrderSDAO, keyed by "IStockSDAO".
        ''' </summary>
        Property StockSDAO As IStockSDAO
            Get
                If _stockSDAO Is Nothing Then
                    _stockSDAO = Prilelia.Sage200.Server.InstancesManager.Resolve(Of IStockSDAO)("IStockSDAO")
                End If

                Return _stockSDAO
            End Get
            Set(value As IStockSDAO)
                _stockSDAO = value
            End Set
        End Property

        ''' <summary>
        ''' Order currently being validated, assigned only on the existing-order path, so that
        ''' OnWarningIgnored can write the chosen option back to it.
        ''' </summary>
        Private _orderDto As PurchaseOrderDTOBase

#End Region

#Region "Abstract methods"
        ''' <summary>
        ''' Called once for each Sage line marked for deletion; the result is filled from that line
        ''' and cast to OrderAdditionalChargeDTO or OrderStandardItemDTO depending on the line type,
        ''' so the returned instance must support those casts.
        ''' </summary>
        Protected MustOverride Function GetDetailDto() As PurchaseOrderDetailDTO
#End Region

        ''' <summary>
        ''' Returns True without mapping for new orders and header-only orders; otherwise returns
        ''' False if any existing Sage line failed to map, though every line is still processed.
        ''' </summary>
        Protected Overrides Function InternalValidate(objectToValidate As PurchaseOrderDTOBase) As Boolean
            Dim oPopOrder As POPOrderReturn = objectToValidate.SageObject
            Dim resultValidation As Boolean = True

            ' A new order has no Sage lines to match against, so every child simply gets a new
            ' line and is flagged IsNew.
            If oPopOrder.IsNewOrder Then

                For index = 0 To objectToValidate.Children.Count - 1
                    Dim orderChild As PurchaseOrderDetailDTO = DirectCast(objectToValidate.Children(index), PurchaseOrderDetailDTO)
                    orderChild.SageObject = CreatePOPLine(orderChild, oPopOrder)
                    SetupAnalysisCodes(oPopOrder, orderChild.SageObject)
                    orderChild.IsNew = True
                Next

                Return True
            End If

            ' Upper bound for child LineNumber values: with 3 Sage lines, a child numbered 4 fails
            ' with InvalidLineNumber.
            Dim initialNumberOfLines = oPopOrder.Lines.Count


            ' Must be set before MapSageLineWithDTO runs, because warnings raised there call back
            ' into OnWarningIgnored, which writes to this field.
            Me._orderDto = objectToValidate
            If (Me._orderDto.IsHeaderOnly) Then
                Return True
            End If


            ' The index is 1-based to match DTO LineNumber values, so the collection is read at
            ' index - 1.
            For index = 1 To oPopOrder.Lines.Count
                Dim oLine = oPopOrder.Lines(index - 1)
                ' A failure does not stop the loop, so messages are gathered for all lines before
                ' returning.
                If Not MapSageLineWithDTO(index, initialNumberOfLines, oLine, objectToValidate) Then
                    resultValidation = False
                End If
            Next

            ' Matched children were flagged IsDirty and deletion placeholders IsDeleted; anything
            ' left, such as a child without a LineNumber, becomes a new line appended to the
            ' order.
            For Each child As PurchaseOrderDetailDTO In objectToValidate.Children
                If child.IsDeleted OrElse child.IsDirty Then Continue For
                child.SageObject = CreatePOPLine(child, oPopOrder)
                child.IsNew = True
            Next

            Return resultValidation
        End Function

        ''' <summary>
        ''' Copies the header's AnalysisCode1 to AnalysisCode20 values onto the line by property
        ''' name, so the line inherits the order's analysis settings.
        ''' </summary>
        Protected Sub SetupAnalysisCodes(ByVal popOrder As POPOrderReturn, ByVal line As POPOrderReturnLine)
            Dim strAnalysisValue As String

            For i As Short = 1 To 20
                strAnalysisValue = popOrder.GetAnalysisValueByPropertyName(String.Format("AnalysisCode{0}", i))
                line.GetAnalysisValueByPropertyName(String.Format("AnalysisCode{0}", i))
                line.SetAnalysisFieldValueByPropertyName(String.Format("AnalysisCode{0}", i), strAnalysisValue)
            Next
        End Sub

        ''' <summary>
        ''' Each new line is attached to the order by setting POPOrderReturn; an unrecognised
        ''' LineType yields Nothing, which then becomes the child's SageObject.
        ''' </summary>
        Private Function CreatePOPLine(ByVal purchaseOrderDetailDTO As PurchaseOrderDetailDTO, ByVal popOrder As POPOrderReturn) As POPOrderReturnLine
            Select Case purchaseOrderDetailDTO.LineType
                Case Types.OrderProcessing.Detail.LineType.StandardItem
                    Dim oStdLine = New POPStandardItemLine()
                    oStdLine.POPOrderReturn = popOrder
                    Return oStdLine
                Case Types.OrderProcessing.Detail.LineType.AdditionalCharge
                    Dim oCharge = New POPAdditionalChargeLine()
                    oCharge.POPOrderReturn = popOrder
                    Return oCharge
                Case Types.OrderProcessing.Detail.LineType.FreeText
                    Dim oFreeText = New POPFreeTextLine()
                    oFreeText.POPOrderReturn = popOrder
                    Return oFreeText
                Case Types.OrderProcessing.Detail.LineType.Comment
                    Dim oComment = New POPCommentLine()
                    oComment.POPOrderReturn = popOrder
                    Return oComment
                Case Else
                    Return Nothing
            End Select
        End Function

        ''' <summary>
        ''' Returns True when a child claims this Sage line or when the missing-line decision is
        ''' handled, and False on a bad line number, a type mismatch, an unaccepted warning or an
        ''' undeletable line.
        ''' </summary>
        Private Function MapSageLineWithDTO(ByVal currentIndex As Integer, ByVal totalLinesInSage As Integer, ByVal popOrderReturnLine As POPOrderReturnLine, ByVal purchaseOrderDTO As PurchaseOrderDTOBase) As Boolean
            For Each child As PurchaseOrderDetailDTO In purchaseOrderDTO.Children
                If child.LineNumber IsNot Nothing Then

                    ' Checked for every numbered child before any match is made, so one
                    ' out-of-range child ahead in the list fails every Sage line: with 3 lines and
                    ' a child numbered 5 listed first, each of the 3 calls adds InvalidLineNumber
                    ' and returns False.
                    If child.LineNumber.Value > totalLinesInSage Then
                        Me.AddMessage("InvalidLineNumber")
                        Return False
                    End If

                    ' The first child whose number equals this index claims the line, but only if
                    ' its declared type agrees with the Sage line's type.
                    If child.LineNumber.Value = currentIndex Then

                        Select Case child.LineType
                            Case Types.OrderProcessing.Detail.LineType.AdditionalCharge
                                If popOrderReturnLine.LineType <> LineTypeEnum.AdditionalCharge Then
                                    Me.AddMessage(String.Format("Expected line type at {0} should be '{1}'", currentIndex, "Additional Charge"))
                                    Return False
                                End If
                            Case Types.OrderProcessing.Detail.LineType.Comment
                                If popOrderReturnLine.LineType <> LineTypeEnum.Comment Then
                                    Me.AddMessage(String.Format("Expected line type at {0} should be '{1}'", currentIndex, "Comment"))
                                    Return False
                                End If
                            Case Types.OrderProcessing.Detail.LineType.FreeText
                                If popOrderReturnLine.LineType <> LineTypeEnum.FreeText Then
                                    Me.AddMessage(String.Format("Expected line type at {0} should be '{1}'", currentIndex, "Free Text"))
                                    Return False
                                End If
                            Case Types.OrderProcessing.Detail.LineType.StandardItem
                                If popOrderReturnLine.LineType <> LineTypeEnum.Standard Then
                                    Me.AddMessage(String.Format("Expected line type at {0} should be '{1}'", currentIndex, "Standard"))
                                    Return False
                                End If

                        End Select

                        ' Registers that exception type in AllowableWarnings against this line.
                        ' Marking the child IsDirty keeps InternalValidate's final loop from
                        ' creating a duplicate line for it.
                        AllowableWarnings.Add(popOrderReturnLine, GetType(Sage.Accounting.Exceptions.PriceAndDiscountHaveManualValuesException))
                        child.SageObject = popOrderReturnLine
                        child.IsDirty = True
                        Return True
                    End If
                End If
            Next

            ' No child claimed this line. If the order has no decision yet or is set to delete,
            ' and the sheet-wide flag is off, the user is offered the four delete options.
            If (Not purchaseOrderDTO.DeleteNonExistingLine.HasValue OrElse purchaseOrderDTO.DeleteNonExistingLine.Value) Then
                If (Not purchaseOrderDTO.Parent.DeleteAllMissingLines) Then

                    Dim warningOptions = {
                        New WarningOption("Delete", "Delete all missing lines from this order"),
                        New WarningOption("DeleteAll", "Delete all missing lines from all orders on the sheet"),
                        New WarningOption("DontDelete", "Don't delete all missing lines from this order"),
                        New WarningOption("DontDeleteAll", "Don't delete all missing lines from all orders on the sheet")
                        }.ToList()
                    If (Not Me.IgnoreWarning(purchaseOrderDTO, "OrderMissingLines", {purchaseOrderDTO.DocumentNo}, warningOptions, 0, False)) Then
                        Return False
                    Else
                        purchaseOrderDTO.DeleteNonExistingLine = True
                    End If

                End If
            End If


            ' When the sheet-wide delete flag is set but this order has no decision yet, a
            ' two-option warning is raised instead; Apply to All is offered only when the sheet
            ' holds more than one order.
            If (purchaseOrderDTO.Parent.DeleteAllMissingLines And (Not purchaseOrderDTO.DeleteNonExistingLine.HasValue)) Then

                'Set up the warning options
                Dim warningOptions As List(Of WarningOption) = {
                New WarningOption("Delete", "Delete all missing lines from this order"),
                New WarningOption("DontDelete", "Don't delete all missing lines from this order")}.ToList()

                Dim warning As WarningMessageDTO
                warning = Me.CreateWarningMessageDTO(purchaseOrderDTO, "OrderMissingLines", {purchaseOrderDTO.DocumentNo}, warningOptions, 0, False)

                warning.AllowApplyToAll = purchaseOrderDTO.Parent.Children.Count > 1

                If Not Me.IgnoreWarning(purchaseOrderDTO, warning) Then
                    Return False
                End If


            End If

            ' Deletion is represented by adding a child DTO flagged IsDeleted rather than by
            ' removing the line from oPopOrder.Lines here.
            If (purchaseOrderDTO.DeleteNonExistingLine.Value = True) Then

                ' Only lines whose ReceiptReturnStatus is NotProcessed can be removed; a processed
                ' line blocks the mapping with a DoNotDeleteLine message naming its description
                ' and index.
                If Not CanDeleteLine(popOrderReturnLine) Then
                    Dim statusLine = "Unable to Remove Purchase Order Line -" & popOrderReturnLine.ItemDescription & " at index " & currentIndex
                    AddMessage("DoNotDeleteLine", statusLine)
                    Return False
                End If

                Dim child As PurchaseOrderDetailDTO = GetDetailDto()

                child.SageObject = popOrderReturnLine
                child.LineNumber = currentIndex

                ' Copies the line type and identifying fields from the Sage line into the
                ' placeholder child so it describes the line being removed.
                Select Case popOrderReturnLine.LineType
                    Case LineTypeEnum.AdditionalCharge
                        child.LineType = Types.OrderProcessing.Detail.LineType.AdditionalCharge
                        DirectCast(child, OrderAdditionalChargeDTO).Code = popOrderReturnLine.ItemCode
                    Case LineTypeEnum.Comment
                        child.LineType = Types.OrderProcessing.Detail.LineType.Comment
                        DirectCast(child, OrderStandardItemDTO).Warehouse = popOrderReturnLine.ItemDescription
                    Case LineTypeEnum.FreeText
                        child.LineType = Types.OrderProcessing.Detail.LineType.FreeText
                        DirectCast(child, OrderStandardItemDTO).Warehouse = popOrderReturnLine.ItemDescription
                        DirectCast(child, OrderStandardItemDTO).Warehouse = popOrderReturnLine.LineQuantity
                    Case LineTypeEnum.Standard
                        child.LineType = Types.OrderProcessing.Detail.LineType.StandardItem
                        DirectCast(child, OrderAdditionalChargeDTO).Code = popOrderReturnLine.ItemCode
                        DirectCast(child, OrderStandardItemDTO).Warehouse = DirectCast(popOrderReturnLine, POPStandardItemLine).WarehouseItem.Warehouse.Name
                End Select
                child.IsDeleted = True
                purchaseOrderDTO.Children.AddChild(child)
            End If


            Return True
        End Function

        ''' <summary>
        ''' Translates the chosen OrderMissingLines option into the order's DeleteNonExistingLine;
        ''' DeleteAll and DontDeleteAll match no case here and leave the value unchanged.
        ''' </summary>
        Protected Overrides Sub OnWarningIgnored(optionChosen As WarningOption)
            Select Case optionChosen.Id
                Case "Delete"
                    Me._orderDto.DeleteNonExistingLine = True

                Case "DontDelete"
                    Me._orderDto.DeleteNonExistingLine = False
            End Select
        End Sub


        ''' <summary>
        ''' A line counts as deletable only while nothing has been received or returned against it.
        ''' </summary>
        Private Function CanDeleteLine(ByVal oLine As POPOrderReturnLine) As Boolean
            If Not oLine.ReceiptReturnStatus = TradeLineStatusEnum.NotProcessed Then
                Return False
            End If

            Return True
        End Function
    End Class
End Namespace
