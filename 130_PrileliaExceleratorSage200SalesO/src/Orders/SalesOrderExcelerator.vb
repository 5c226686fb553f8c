Imports Prilelia.API.Types.Interfaces
Imports Prilelia.DTO.Base
Imports Prilelia.Excelerator.Sage200.Finance
Imports Prilelia.Excelerator.Types.Events
Imports Prilelia.Sage200.Finance.Server.Types.SalesOrder
Imports Prilelia.Sage200.Finance.Server.Types.SalesOrder.Detail
Imports Prilelia.Sage200.Finance.Server.Types.SalesOrder.Header
Imports Prilelia.Sage200.Finance.Types.SalesOrder

Namespace Prilelia.Excelerator.Sage200.SalesOrder.Orders

    ''' <summary>
    ''' The sales order sheet: save (with or without raising the purchase orders of its
    ''' back-to-back lines), calculate prices, delete lines, additional charges, download and print,
    ''' on 019's SOP base.
    ''' </summary>
    Public Class SalesOrderExcelerator
        Inherits SOPExceleratorBase(Of SalesOrderDTO, SalesOrderItemDTO, SalesOrderBaseDTO)

        Private ReadOnly _salesOrderAPI As ISalesOrderAPI

        Public Sub New(serviceAggregate As IOrderExceleratorServiceAggregate)
            MyBase.New(serviceAggregate)
            _salesOrderAPI = CType(serviceAggregate.BusinessAPI, ISalesOrderAPI)
        End Sub

        Protected Overrides ReadOnly Property ProgramName As String
            Get
                Return "Sage200SalesOrderExcelerator"
            End Get
        End Property

        Protected Overrides ReadOnly Property HelpFileName As String
            Get
                Return "Sage200SalesOrder.html"
            End Get
        End Property

        Protected Overrides ReadOnly Property DeleteHelpPage As String
            Get
                Return HelpFileName
            End Get
        End Property

        Protected Overrides ReadOnly Property TransactionTypeDesc As String
            Get
                Return "Sales Order"
            End Get
        End Property

        ''' <summary>Downloads the sales orders picked in the browse, when Sage lets the user enquire.</summary>
        Public Sub DownloadSalesOrder()
            If _salesOrderAPI.CanEnquire() Then
                InternalDownload(OrderEntityBrowse)
            Else
                EventPublisher.Publish(New BusinessErrorEvent("You cannot download sales order(s) because this feature is disabled in Sage. Please contact Sage Administrator. ", ""))
            End If
        End Sub

        Public Sub PrintSalesOrder()
            InternalPrintItems()
        End Sub

        ''' <summary>
        ''' Saves the sheet as SaveBatch does, then raises the purchase orders of the saved orders'
        ''' back-to-back lines (the server's SaveAndGeneratorPO).
        ''' </summary>
        Public Sub SaveAndGeneratePO()
            InternalSaveBatch(Function(batch) AttemptSaveSubBatch(batch, AddressOf InvokeSaveAndGeneratePO), Nothing)
        End Sub

        Private Function InvokeSaveAndGeneratePO(api As IBusinessAPI, batch As MainBusinessDTO) As MainBusinessDTO
            CType(api, ISalesOrderAPI).SaveAndGeneratorPO(batch)
            Return batch
        End Function
    End Class

End Namespace
