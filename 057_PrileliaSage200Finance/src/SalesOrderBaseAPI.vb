' Gives sales order code one API for saving, pricing, deleting lines, reading lookup lists and
' fetching orders and quotations. Each of these calls goes either to a remote portal or to a local
' business server. Every dispatching method checks SageDetailsProvider.IsSageOnline. When it is
' true, the method passes its own name, taken through NameOf, and its arguments to
' GetPortalObject.CallMethod. Otherwise it calls the same-named method on BusinessServerAPI.
' PrintOrders does not follow this pattern: it always loads orders from BusinessServerAPI and
' prints them through the Sage reporting service.
Imports Prilelia.Sage200.Finance.Server
Imports Prilelia.Sage200.Finance.Server.SOP
Imports Prilelia.Sage200.Finance.Types.SalesOrder
Imports Prilelia.DTO.Base
Imports Prilelia.DTO.Base.Core
Imports Prilelia.DTO.Base.Attributes

''' <summary>
''' The class is MustInherit and generic over T, which is constrained to SalesOrderServerAPIBase, so
''' only a subclass that fixes T can be created.
''' </summary>
Public MustInherit Class SalesOrderBaseAPI(Of T As SalesOrderServerAPIBase)
    Inherits OrderProcessing.OrderAPI(Of T)
    Implements ISalesOrderAPI

    Public Overrides Function SaveAndGeneratorPO(batchDTO As IMainBusinessObject) As Boolean Implements ISalesOrderAPI.SaveAndGeneratorPO
        Dim result As Boolean

        If SageDetailsProvider.IsSageOnline Then
            ' The remote call returns Object, which CBool converts. NameOf ties the remote method
            ' name to this method's own name, so both sides must share that name.
            result = CBool(GetPortalObject.CallMethod(PortalServerAPI, NameOf(SaveAndGeneratorPO), {batchDTO}))
        Else
            result = BusinessServerAPI.SaveAndGeneratorPO(batchDTO)
        End If

        Return result
    End Function

    Public Overrides Function CalculatePrices(batchDTO As IMainBusinessObject) As IMainBusinessObject Implements ISalesOrderAPI.CalculatePrices
        If SageDetailsProvider.IsSageOnline Then
            batchDTO = GetPortalObject.CallMethod(PortalServerAPI, NameOf(CalculatePrices), {batchDTO})
        Else
            batchDTO = BusinessServerAPI.CalculatePrices(batchDTO)
        End If
        ' Messages are mapped on whichever batch came back, online or local. Because batchDTO is
        ' reassigned, the reference returned may not be the one passed in.
        MapMessagesInBatch(batchDTO)
        Return batchDTO
    End Function

    Public Overrides Function DeleteOrderItems(dto As Server.Types.OrderProcessing.Header.OrderDTO) As Server.Types.OrderProcessing.Header.OrderDTO Implements ISalesOrderAPI.DeleteOrderItems
        Dim result As Server.Types.OrderProcessing.Header.OrderDTO

        If SageDetailsProvider.IsSageOnline Then
            result = GetPortalObject.CallMethod(PortalServerAPI, NameOf(DeleteOrderItems), {dto})
        Else
            result = BusinessServerAPI.DeleteOrderItems(dto)
        End If

        Return result
    End Function

    <CacheResultByCompany>
    Public Overrides Function GetAdditionalCharges() As List(Of Server.Types.Stock.StockBrowseDTO) Implements ISalesOrderAPI.GetAdditionalCharges

        Dim result As List(Of Server.Types.Stock.StockBrowseDTO)

        If SageDetailsProvider.IsSageOnline Then
            ' Nothing is passed as the argument array because the remote method takes no
            ' parameters.
            result = GetPortalObject.CallMethod(PortalServerAPI, NameOf(GetAdditionalCharges), Nothing)
        Else
            result = BusinessServerAPI.GetAdditionalCharges()
        End If

        Return result
    End Function

    Public Overrides Function GetAnalysisCodes(analysisCodeIndex As Integer) As Server.Types.AnalysisCodeDto Implements ISalesOrderAPI.GetAnalysisCodes

        Dim result As Server.Types.AnalysisCodeDto


        If SageDetailsProvider.IsSageOnline Then
            ' The Integer index is placed in an explicit Object array so CallMethod receives it as
            ' a single object argument.
            result = GetPortalObject.CallMethod(PortalServerAPI, NameOf(GetAnalysisCodes), New Object() {analysisCodeIndex})
        Else
            result = BusinessServerAPI.GetAnalysisCodes(analysisCodeIndex)
        End If

        Return result

    End Function


    <CacheResultByCompany>
    Public Overrides Function GetConfirmations() As List(Of CodeAndNameDTO) Implements ISalesOrderAPI.GetConfirmations
        Dim result As List(Of CodeAndNameDTO)

        If SageDetailsProvider.IsSageOnline Then
            result = GetPortalObject.CallMethod(PortalServerAPI, NameOf(GetConfirmations), Nothing)
        Else
            result = BusinessServerAPI.GetConfirmations()
        End If

        Return result

    End Function

    Public Overrides Function GetAccountAddresses(customerName As String) As List(Of Server.Types.DeliveryAddressDTO) Implements ISalesOrderAPI.GetAccountAddresses

        Dim result As List(Of Server.Types.DeliveryAddressDTO)

        If SageDetailsProvider.IsSageOnline Then
            ' When online, this method and the ones below it name BusinessServerAPI as the target
            ' of CallMethod, where the methods above name PortalServerAPI.
            result = GetPortalObject.CallMethod(BusinessServerAPI, NameOf(GetAccountAddresses), {customerName})
        Else
            result = BusinessServerAPI.GetAccountAddresses(customerName)
        End If

        Return result

    End Function

    Public Function GetSalesOrdersByDocumentNumbers(dataArgs As Types.Browse.OrderDataServiceArgs) As List(Of Server.Types.OrderProcessing.Header.OrderDTO)
        Dim result As List(Of Server.Types.OrderProcessing.Header.OrderDTO)

        If SageDetailsProvider.IsSageOnline Then
            ' The remote Object is cast to IEnumerable before it is assigned to the List result.
            result = CType(GetPortalObject.CallMethod(BusinessServerAPI, NameOf(GetSalesOrdersByDocumentNumbers), {dataArgs}), IEnumerable)
        Else
            result = BusinessServerAPI.GetSalesOrdersByDocumentNumbers(dataArgs)
        End If

        Return result

    End Function

    <CacheResultByCompany>
    Public Function GetAccounts() As List(Of Server.Types.SalesLedger.CustomerBrowseDTO)
        Dim result As List(Of Server.Types.SalesLedger.CustomerBrowseDTO)

        If SageDetailsProvider.IsSageOnline Then
            result = GetPortalObject.CallMethod(BusinessServerAPI, NameOf(GetAccounts), Nothing)
        Else
            result = BusinessServerAPI.GetAccounts()
        End If

        Return result

    End Function

    ''' <summary>
    ''' The method is Private but implements ISalesOrderAPI.GetProjectCodesForSOP, so other code can
    ''' reach it only through an ISalesOrderAPI reference.
    ''' </summary>
    Private Function GetProjectCodesForSOP(accountNo As String) As List(Of Server.Types.ProjectCodeForBrowse) Implements ISalesOrderAPI.GetProjectCodesForSOP
        Dim result As List(Of Server.Types.ProjectCodeForBrowse)

        If SageDetailsProvider.IsSageOnline Then
            result = GetPortalObject.CallMethod(BusinessServerAPI, NameOf(GetProjectCodesForSOP), {accountNo})
        Else
            result = BusinessServerAPI.GetProjectCodesForSOP(accountNo)
        End If

        Return result

    End Function


    ''' <summary>
    ''' This method has no online branch. It loads the orders for the given document numbers from
    ''' BusinessServerAPI and runs the report layout file named by useLayout, filtered to those
    ''' orders. The report is then sent straight to print.
    ''' </summary>
    Public Overrides Function PrintOrders(documentNos As List(Of String), useLayout As String) As Boolean
        Dim printSucess As Boolean = False
        ' GetOrders runs before the Try, so if it throws, the Finally cleanup below does not run.
        Dim returns = BusinessServerAPI.GetOrders(documentNos)
        Try

            ' When no order matches, no report runs, yet the method still returns True because the
            ' flag is set after this If.
            If returns.Count > 0 Then
                Dim report As Sage.Accounting.Reporting.Report = Sage.Accounting.Application.ReportingService.CreateReport()
                Dim criteria As New Sage.Accounting.Reporting.Criteria()
                Dim criterion As Sage.Accounting.Reporting.Criterion = criteria.Add()
                ' The report is filtered on the order/return id key; the single criterion holds
                ' one value per loaded order.
                criterion.Name = "Key_SOPOrderReturns_SOPOrderReturnID"


                Dim values As New List(Of Object)
                ' For example, three document numbers that resolve to three orders give a Values
                ' array of three primary keys.
                For Each orderReturn As Sage.Accounting.SOP.SOPOrderReturn In returns
                    values.Add(orderReturn.PrimaryKey)
                Next

                criterion.Values = values.ToArray()


                report.FileName = useLayout
                report.OutputMode = Sage.Accounting.Reporting.OutputModeEnum.Print
                report.Criteria = criteria
                report.Run()
            End If
            printSucess = True
        Catch ex As Exception
            ' Errors reach the caller unchanged, and the Finally block still runs first.
            Throw
        Finally
            ' Each loaded order is disposed and its list slot set to Nothing, whether the report
            ' ran, was skipped or threw.
            If returns IsNot Nothing Then
                For c = 0 To returns.Count - 1
                    returns(c).Dispose()
                    returns(c) = Nothing
                Next
            End If
        End Try

        Return printSucess
    End Function


    ''' <summary>
    ''' This uses the same dispatch as GetSalesOrdersByDocumentNumbers, but targets the quotation
    ''' lookup, which returns the same OrderDTO header type.
    ''' </summary>
    Public Function GetQuotationsByDocumentNumbers(dataArgs As Types.Browse.OrderDataServiceArgs) As List(Of Server.Types.OrderProcessing.Header.OrderDTO)
        Dim result As List(Of Server.Types.OrderProcessing.Header.OrderDTO)

        If SageDetailsProvider.IsSageOnline Then
            result = CType(GetPortalObject.CallMethod(BusinessServerAPI, NameOf(GetQuotationsByDocumentNumbers), {dataArgs}), IEnumerable)
        Else
            result = BusinessServerAPI.GetQuotationsByDocumentNumbers(dataArgs)
        End If

        Return result
    End Function


    ''' <summary>
    ''' This returns quotations shaped as sales order headers, again cast to IEnumerable on the
    ''' online path.
    ''' </summary>
    Public Function GetQuotationsAsSalesOrdersByDocumentNumbers(dataArgs As Types.Browse.OrderDataServiceArgs) As List(Of Server.Types.OrderProcessing.Header.OrderDTO)

        Dim result As List(Of Server.Types.OrderProcessing.Header.OrderDTO)

        If SageDetailsProvider.IsSageOnline Then
            result = CType(GetPortalObject.CallMethod(BusinessServerAPI, NameOf(GetQuotationsAsSalesOrdersByDocumentNumbers), {dataArgs}), IEnumerable)
        Else
            result = BusinessServerAPI.GetQuotationsAsSalesOrdersByDocumentNumbers(dataArgs)
        End If

        Return result

    End Function

End Class
