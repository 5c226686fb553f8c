' Reads sales orders by handing off to the base class's generic order readers, fixing the header
' and line types to SalesOrderDTO and SalesOrderItemDTO. Both the list read and the single-order
' read use FindSalesOrder for lookup, so they share one mapping path.
Imports Prilelia.DTO.Base.Interfaces
Imports Prilelia.Sage200.Finance.Server.Types.OrderProcessing.Header
Imports Prilelia.Sage200.Finance.Server.Types.SalesOrder.Detail
Imports Prilelia.Sage200.Finance.Server.Types.SalesOrder.Header
Imports Prilelia.Sage200.Finance.Types.Browse

Namespace Prilelia.Sage200.Finance.Server.SOP
    Public Class SalesOrderSDAO
        Inherits SalesOrderSDAOBase
        Implements ISalesOrderSDAO

        Public Sub New(progressPublisher As IProgressPublisher)
            MyBase.New(progressPublisher)
        End Sub

        ''' <summary>
        ''' Leaves the base on its parameterless constructor, so no progress publisher is passed.
        ''' </summary>
        Public Sub New()
        End Sub

        Public Function GetSalesOrders(dataArgs As OrderDataServiceArgs) As List(Of OrderDTO) Implements ISalesOrderSDAO.GetSalesOrders
            ' FindSalesOrder goes in as a delegate, so GetOrders decides which documents it looks
            ' up.
            Return GetOrders(Of SalesOrderDTO, SalesOrderItemDTO)(dataArgs, AddressOf FindSalesOrder)
        End Function

        Public Overridable Function GetSalesOrder(documentNo As String) As OrderDTO Implements ISalesOrderSDAO.GetSalesOrder
            ' Passes False for both flags.
            Return GetSalesOrder(documentNo, False, False)
        End Function

        Public Function GetSalesOrder(documentNo As String, preserveSageObj As Boolean, headerOnly As Boolean) As OrderDTO Implements ISalesOrderSDAO.GetSalesOrder
            Return GetOrder(Of SalesOrderDTO, SalesOrderItemDTO)(FindSalesOrder(documentNo), preserveSageObj, headerOnly)
        End Function
    End Class
End Namespace
