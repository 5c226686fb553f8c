Imports Prilelia.Sage200.Server
Imports Prilelia.Sage200.Server.Validation
Imports Prilelia.Sage200.Finance.Types
Imports Prilelia.Sage200.Finance.Server.POP
Imports Sage.Accounting
Imports Sage.Accounting.Exceptions
Imports Prilelia.Sage200.Finance.Server.Types.PurchaseOrder.Detail
Imports Prilelia.Sage200.Finance.Server.Types.OrderProcessing.Header
Imports Prilelia.Sage200.Finance.Server.Types.PurchaseOrder.Header
Imports Prilelia.Sage200.Finance.Server.Types.OrderProcessing.Detail
Imports Sage.Accounting.POP
Imports System.Text

Namespace Prilelia.Sage200.Finance.Server.Validation.Order
  ''' <summary>
  ''' The DeleteLineValidator class removes the purchase order lines that are flagged as
  ''' deleted from the live order, then recalculates and updates the order.
  ''' </summary>
  Public Class DeleteLineValidator
    Inherits DTOWarningValidator(Of PurchaseOrderDTOBase)


#Region " Property SDAOs "

    ''' <summary>
    ''' This property represents the purchase order SDAO.
    ''' </summary>
    ''' <value>Represents the purchase order SDAO</value>
    <Runtime.Serialization.IgnoreDataMember>
    Public Overridable Property PurchaseOrderSDAO() As IPurchaseOrderSDAO
      Get
        If _purchaseOrderSDAO Is Nothing Then
          _purchaseOrderSDAO = InstancesManager.Resolve(Of IPurchaseOrderSDAO)("IPurchaseOrderSDAO")
        End If
        Return _purchaseOrderSDAO
      End Get

      Set(ByVal value As IPurchaseOrderSDAO)
        _purchaseOrderSDAO = value
      End Set
    End Property

    Private _purchaseOrderSDAO As IPurchaseOrderSDAO
#End Region

#Region " Old Validations "
    ''' <summary>
    ''' This method is the main one called while validating the object DTO types. It
    ''' collects the line numbers of the deleted lines and removes them from the order.
    ''' </summary>
    ''' <param name="objectToValidate">Represents an instance of the
    ''' PurchaseOrderDTOBase object DTO being validated.</param>
    ''' <returns>Returns True or throws a new exception of any error is found by the
    ''' validator.</returns>
    Protected Overrides Function InternalValidate(ByVal objectToValidate As PurchaseOrderDTOBase) As Boolean


      Dim result = True

      Dim deleteItems As New List(Of Integer)

      For Each line As PurchaseOrderDetailDTO In objectToValidate.Children

        If line.IsDeleted Then
          ' Line numbers are 1-based; DeleteOrderLine subtracts one to index the live order's
          ' Lines.
          deleteItems.Add(CInt(line.LineNumber))
        End If

      Next



      ' DeleteOrderLine returns True or throws. With no deleted lines, the order is still
      ' recalculated and saved.
      result = DeleteOrderLine(objectToValidate, deleteItems)


      Return result
    End Function


    ''' <summary>
    ''' This method removes the given lines from the live order, then recalculates and
    ''' updates the order.
    ''' </summary>
    ''' <param name="dto">This parameter represents the object DTO document.</param>
    ''' <param name="deleteItems">This parameters represents the order detail line numbers
    ''' to be deleted.</param>
    ''' <returns>Returns True if the order is updated; otherwise an exception is raised
    ''' with a suitable error message.</returns>
    Private Function DeleteOrderLine(ByVal dto As OrderDTO, ByVal deleteItems As List(Of Integer)) As Boolean


      PurchaseOrderSDAO.GetPurchaseOrder(dto.DocumentNo, False, False)

      ' Get a reference to the live order
      Dim order As POPOrder = PurchaseOrderSDAO.FindPOPOrder(dto.DocumentNo)
      ' Nothing means the document is not found among live orders.
      If order Is Nothing Then
        Throw New Exception("Invalid document number or order is not live.")
      End If

      Dim errors As New StringBuilder
      Dim linesToDelete As New List(Of Sage.Accounting.POP.POPOrderReturnLine)

      For Each lineNumber As Integer In deleteItems
        If lineNumber > order.Lines.Count Then
          Throw New Exception(String.Format("Line number '{0}' does not exist in the order.", lineNumber))
        End If
        Dim line = order.Lines.Item(lineNumber - 1)
        linesToDelete.Add(line)
      Next

      If Not String.IsNullOrWhiteSpace(errors.ToString) Then Throw New Exception(errors.ToString)

      Dim linesRemoved As Integer = 0
      ' iterate through each lines and remove flagged ones
      For Each line As POPOrderReturnLine In linesToDelete

        ' Throwing here skips CalculateValues and Update for the whole order.
        If line.ReceiptReturnStatus Then
          If line.ReceiptReturnQuantity > 0 Then
            Throw New Exception(String.Format("Quantity received for line -'{0}'. Cannot be removed.", line.ItemDescription))
          End If
        End If

        ' Each tolerated warning is registered as allowable and RemoveLine is retried. The loop
        ' ends when the removal succeeds or when a refusal skips the line.
        Do
          Try

            line.RemoveLine(True, False)
            linesRemoved += 1
            Exit Do

          Catch ex As Exceptions.Ex20471Exception
            Sage.Accounting.Application.AllowableWarnings.Add(line, GetType(Exceptions.Ex20471Exception))
          Catch ex As Exceptions.Ex21350Exception
            ' This warning is registered against the order, not the line.
            Sage.Accounting.Application.AllowableWarnings.Add(line.POPOrderReturn, GetType(Exceptions.Ex21350Exception))
          Catch ex As Exceptions.Ex21369Exception
            Sage.Accounting.Application.AllowableWarnings.Add(line.POPOrderReturn, GetType(Exceptions.Ex21369Exception))
          Catch ex As Exceptions.LineHasAllocatedStockException
            Sage.Accounting.Application.AllowableWarnings.Add(line, GetType(Exceptions.LineHasAllocatedStockException))
          Catch ex As Exceptions.LineHasBeenFullyDespatchedException
            ' Refusals skip this line without raising an error, so the remaining lines and the
            ' save still go ahead.
            Exit Do
          Catch ex As Exceptions.LineHasBeenPartiallyDespatchedException
            Exit Do
          Catch ex As Exceptions.LineHasBeenFullyReceivedException
            Exit Do
          Catch ex As Exceptions.LineHasBeenPartiallyReceivedException
            Exit Do
          Catch ex As Exceptions.Ex20284Exception
            Exit Do
          Catch ex As Exceptions.Ex20337Exception
            Exit Do
          Catch ex As Exceptions.Ex20293Exception
            Exit Do
          Catch ex As Exceptions.Ex20380Exception
            Exit Do
          Catch ex As Exceptions.PriceAndDiscountHaveManualValuesException
            Exit Do
          Catch ex As Exceptions.Ex20470Exception
            Exit Do
          Catch ex As Exceptions.Ex20469Exception
            Exit Do
          Catch ex As Exceptions.Ex20499Exception
            Exit Do
          Catch ex As Exceptions.Ex20242Exception
            Exit Do
          Catch ex As Exceptions.Ex20473Exception
            ' Tolerated only if the caller confirms this warning key; otherwise the line stays.
            If IgnoreWarning(dto, "DeletePOPLinkToSOP", New String() {ex.Message}) Then
              Sage.Accounting.Application.AllowableWarnings.Add(line, GetType(Exceptions.Ex20473Exception))
            Else
              Exit Do
            End If
          Catch ex As Exceptions.Ex20475Exception
            If IgnoreWarning(dto, "ReSubmitOrderLines", New String() {ex.Message}) Then
              Sage.Accounting.Application.AllowableWarnings.Add(line, GetType(Exceptions.Ex20475Exception))
            Else
              Exit Do
            End If
          Catch ex As Exceptions.SageAccountingException
            Exit Do
          Catch ex As Exception
            ' Any other failure propagates, so the order is not recalculated or saved.
            Throw
          End Try
        Loop

      Next

      ' Totals are recalculated after all removals, then persisted once.
      order.CalculateValues()
      order.Update()

      Return True
    End Function

#End Region
  End Class
End Namespace
