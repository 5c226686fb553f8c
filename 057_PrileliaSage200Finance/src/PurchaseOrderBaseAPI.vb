' Implements the purchase order side of the order API, handing item deletion, price calculation,
' PO generation and lookups to a PurchaseOrderServerAPIBase. Each forwarding method follows one
' pattern: when SageDetailsProvider.IsSageOnline returns true, the request goes through
' GetPortalObject().CallMethod by method name; otherwise BusinessServerAPI is cast to
' PurchaseOrderServerAPIBase and called directly. CalculatePrices also checks the returned batch
' and turns its first non-warning message into an exception. PrintOrders fetches print items from
' the server, runs one on-screen report keyed on their primary keys, and then disposes the items.
Imports System.Collections.Generic
Imports Prilelia.API.Framework
Imports Prilelia.Sage200.Finance.Server.Types.OrderProcessing.Header
Imports Prilelia.Sage200.Finance.Server.Types.Stock
Imports Prilelia.Sage200.Finance.OrderProcessing
Imports Prilelia.Sage200.Finance.Server
Imports Prilelia.Sage200.Finance.Server.Types
Imports Prilelia.Sage200.Finance.Types
Imports Prilelia.Sage200.Finance.Types.Browse
Imports Prilelia.DTO.Base
Imports Prilelia.DTO.Base.Attributes
Imports Prilelia.DTO.Base.Core
Imports Sage.Accounting.Reporting
Imports System.Linq
Imports Sage.ObjectStore

''' <summary>
''' Base class for PurchaseOrderAPI and PickingSlipAPI to share same functions.
''' </summary>
Public MustInherit Class PurchaseOrderBaseAPI(Of T As PurchaseOrderServerAPIBase)
    Inherits Prilelia.Sage200.Finance.OrderProcessing.OrderAPI(Of T)
    Implements Prilelia.Sage200.Finance.Types.PurchaseOrder.IPurchaseOrderAPI

    Public MustOverride Function GetPurchaseOrderByExternalId(fieldName As String, value As String) As OrderDTO

    Public Overrides Function SaveAndGeneratorPO(ByVal batchDTO As IMainBusinessObject) As Boolean
        If SageDetailsProvider.IsSageOnline() Then
            ' The portal result is converted with CBool, so the online path needs the server to
            ' return a value that converts to Boolean.
            Return CBool(GetPortalObject().CallMethod(BusinessServerAPI, "SaveAndGeneratorPO", {batchDTO}))
        End If
        Return CType(BusinessServerAPI, PurchaseOrderServerAPIBase).SaveAndGeneratorPO(batchDTO)
    End Function

    Public Overrides Function CalculatePrices(ByVal batchDTO As IMainBusinessObject) As IMainBusinessObject
        If SageDetailsProvider.IsSageOnline() Then
            ' Both branches reassign batchDTO, so the checks below work on the batch the server
            ' returned, not the one passed in.
            batchDTO = CType(GetPortalObject().CallMethod(BusinessServerAPI, "CalculatePrices", {batchDTO}), IMainBusinessObject)
        Else
            batchDTO = CType(BusinessServerAPI, PurchaseOrderServerAPIBase).CalculatePrices(batchDTO)
        End If

        MapMessagesInBatch(batchDTO)
        If batchDTO.ErrorList IsNot Nothing Then
            ' Types are compared exactly, so only entries whose runtime type is WarningMessageDTO
            ' itself count as warnings, and any other entry counts as an error. For example, a
            ' list holding one warning and one error described as "Price missing" throws with that
            ' text, while a list of only warnings, an empty list or Nothing lets the batch be
            ' returned.
            If batchDTO.ErrorList.Where(Function(x) x.GetType IsNot GetType(WarningMessageDTO)).Count > 0 Then
                ' The text comes from the first entry in ErrorList that is not a warning.
                Throw New Exception(batchDTO.ErrorList.First(Function(x) x.GetType IsNot GetType(WarningMessageDTO)).Description)
            End If
        End If

        Return batchDTO
    End Function

    Public Overrides Function DeleteOrderItems(dto As OrderDTO) As OrderDTO
        If SageDetailsProvider.IsSageOnline() Then
            Return CType(GetPortalObject().CallMethod(BusinessServerAPI, "DeleteOrderItems", {dto}), OrderDTO)
        End If
        Return CType(BusinessServerAPI, PurchaseOrderServerAPIBase).DeleteOrderItems(dto)
    End Function

    <CacheResultByCompany()>
    Public Overrides Function GetAdditionalCharges() As List(Of StockBrowseDTO)
        If SageDetailsProvider.IsSageOnline() Then
            Return CType(GetPortalObject().CallMethod(BusinessServerAPI, "GetAdditionalCharges", Nothing), List(Of StockBrowseDTO))
        End If
        Return CType(BusinessServerAPI, PurchaseOrderServerAPIBase).GetAdditionalCharges()
    End Function

    Public Overrides Function GetAnalysisCodes(analysisCodeIndex As Integer) As AnalysisCodeDto
        If SageDetailsProvider.IsSageOnline() Then
            ' The integer index is boxed into an explicit Object array and passed as the single
            ' argument.
            Return CType(GetPortalObject().CallMethod(BusinessServerAPI, "GetAnalysisCodes", New Object() {analysisCodeIndex}), AnalysisCodeDto)
        End If
        Return CType(BusinessServerAPI, PurchaseOrderServerAPIBase).GetAnalysisCodes(analysisCodeIndex)
    End Function

    <CacheResultByCompany()>
    Public Overrides Function GetConfirmations() As List(Of CodeAndNameDTO)
        If SageDetailsProvider.IsSageOnline() Then
            Return CType(GetPortalObject().CallMethod(BusinessServerAPI, "GetConfirmations", Nothing), List(Of CodeAndNameDTO))
        End If
        Return CType(BusinessServerAPI, PurchaseOrderServerAPIBase).GetConfirmations()
    End Function


    Public Function GetPurchaseOrdersByDocumentNumbers(ByVal dataArgs As OrderDataServiceArgs) As IEnumerable(Of OrderDTO)
        If SageDetailsProvider.IsSageOnline() Then
            ' The portal result arrives untyped, so it is enumerated, each element is cast to
            ' OrderDTO and the results are copied into a List; an element of any other type throws
            ' InvalidCastException.
            Return CType(GetPortalObject().CallMethod(BusinessServerAPI, "GetPurchaseOrdersByDocumentNumbers", {dataArgs}), IEnumerable).Cast(Of OrderDTO)().ToList()
        End If
        ' The direct branch returns the sequence exactly as the server API hands it back.
        Return CType(BusinessServerAPI, PurchaseOrderServerAPIBase).GetPurchaseOrdersByDocumentNumbers(dataArgs)
    End Function


    ''' <summary>
    ''' With no access modifier this function defaults to Public, and it implements
    ''' IPurchaseOrderAPI.GetLandedCostTypes.
    ''' </summary>
    Function GetLandedCostTypes() As List(Of CodeAndNameDTO) Implements Types.PurchaseOrder.IPurchaseOrderAPI.GetLandedCostTypes
        If SageDetailsProvider.IsSageOnline() Then
            Return CType(GetPortalObject().CallMethod(BusinessServerAPI, "GetLandedCostTypes", Nothing), List(Of CodeAndNameDTO))
        End If

        Return CType(BusinessServerAPI, PurchaseOrderServerAPIBase).GetLandedCostTypes()
    End Function

    Public Overrides Function GetAccountAddresses(name As String) As List(Of DeliveryAddressDTO)
        ' Returns Nothing for every name, so callers must check for Nothing instead of expecting
        ' an empty list.
        Return Nothing
    End Function

    Public Overrides Function PrintOrders(documentNos As List(Of String), useLayout As String) As Boolean
        ' Print items are always fetched directly from the server API, with no online branch; a
        ' Nothing result makes the Count check throw before any report runs.
        Dim result As List(Of Sage.Accounting.POP.POPPrintOrderItem) = CType(BusinessServerAPI, PurchaseOrderServerAPIBase).GetPrintPOPOrder(documentNos)
        Try
            If (result.Count > 0) Then
                Dim keys = New List(Of Object)()
                Dim report1 As Sage.Accounting.Reporting.Report = Sage.Accounting.Application.ReportingService.CreateReport()
                Dim criteria As New Sage.Accounting.Reporting.Criteria()
                ' One criterion named Key_POPOrderReturns_POPOrderReturnID carries every key, so a
                ' single report run covers all items; if the server returns three items, Values
                ' holds their three primary keys in list order.
                Dim keyCriterion As Criterion = criteria.Add()
                keyCriterion.Name = "Key_POPOrderReturns_POPOrderReturnID"
                For Each ItemData In result
                    keys.Add(ItemData.PrimaryKey)
                Next
                keyCriterion.Values = keys.ToArray()
                ' The layout name goes to FileName unchanged, and output is sent to the screen.
                report1.FileName = useLayout
                report1.OutputMode = OutputModeEnum.Screen
                report1.Criteria = criteria
                report1.Run()
            End If

            ' True is returned even when no print items were found and no report ran.
            Return True

        Catch ex As Exception
            ' Rethrows the exception unchanged with its original stack trace; the Finally block
            ' still disposes the items before the exception leaves.
            Throw
        Finally
            If (result IsNot Nothing) Then
                For i As Integer = 0 To result.Count - 1
                    ' Each print item is disposed as a MetaDataObject and its slot cleared,
                    ' whether the report ran, was skipped or threw.
                    CType(result(i), MetaDataObject).Dispose()
                    result(i) = Nothing
                Next
            End If
        End Try
    End Function
End Class
