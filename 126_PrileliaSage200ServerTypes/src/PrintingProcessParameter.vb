Imports Newtonsoft.Json
Imports Prilelia.DTO.Base

''' <summary>
''' Marked Serializable, so binary serialization also needs PrintObject to hold a serializable
''' value.
''' </summary>
<Serializable()>
Public Class PrintingProcessParameter

    ''' <summary>
    ''' Company Code
    ''' </summary>
    Public Property Company As String

    ''' <summary>
    ''' The module type of the print object
    ''' </summary>
    Public Property ModuleType As DTO.Base.ModuleTypeEnum

    ''' <summary>
    ''' Object to be printed
    ''' </summary>
    Public Property PrintObject As Object

    ''' <summary>
    '''  Name of the layout to be used
    ''' </summary>
    Public Property Layout As String

    ''' <summary>
    ''' Set on the request that asks the printing program to end.
    ''' </summary>
    Public Property CloseProcess As Boolean?

    Private _message As String
    ''' <summary>
    ''' The object to be printed as JSON, the form in which the printing program reads it.
    ''' </summary>
    Public Property Message As String
        Get
            If _message Is Nothing AndAlso PrintObject IsNot Nothing Then
                Return JsonConvert.SerializeObject(PrintObject)
            End If
            Return _message
        End Get
        Set(value As String)
            _message = value
        End Set
    End Property

    Private _operation As String
    ''' <summary>
    ''' The printing program's job for the module type, e.g. PrintSalesOrder for SalesOrder.
    ''' </summary>
    Public Property Operation As String
        Get
            If _operation IsNot Nothing Then Return _operation
            Select Case ModuleType
                Case ModuleTypeEnum.NLJournal
                    Return "PrintNLJournals"
                Case ModuleTypeEnum.PurchaseOrders
                    Return "PrintPurchaseOrder"
                Case ModuleTypeEnum.PurchaseReturns
                    Return "PrintPurchaseReturn"
                Case ModuleTypeEnum.SalesReturns
                    Return "PrintSalesReturn"
                Case ModuleTypeEnum.StockTransfers
                    Return "PrintStockTransfer"
                Case Else
                    Return "Print" & ModuleType.ToString()
            End Select
        End Get
        Set(value As String)
            _operation = value
        End Set
    End Property

End Class
