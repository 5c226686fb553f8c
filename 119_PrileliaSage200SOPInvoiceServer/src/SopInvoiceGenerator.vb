Imports System.Collections.Generic
Imports System.IO
Imports Prilelia.Sage200.Finance.Server.LedgerInvoice
Imports Prilelia.Sage200.Finance.Server.SOP
Imports Prilelia.Sage200.Finance.Server.Types.SalesOrder
Imports Prilelia.Sage200.Finance.Types.Browse
Imports Sage.Accounting.Common
Imports Sage.Accounting.Reporting
Imports Sage.Accounting.SOP
Imports Sage.Accounting.SOP.Views
Imports Sage.ObjectStore

''' <summary>
''' Produces the invoice PDF for one sales order. It checks the order can be invoiced, prints a new
''' invoice or reprints the posted one, then fills the DTO with order details, invoice details and
''' PDF bytes.
''' </summary>
Friend Class SopInvoiceGenerator
    Implements ISopReport
    Private ReadOnly _salesOrderSDAO As ISalesOrderSDAO
    Private ReadOnly _salesInvoiceSDAO As ILedgerInvoiceSDAO

    ''' <summary>
    ''' Both data access objects are required, so a missing binding fails at construction rather
    ''' than on the first request.
    ''' </summary>
    Public Sub New(salesOrderSDAO As ISalesOrderSDAO, salesInvoiceSDAO As ILedgerInvoiceSDAO)
        If salesOrderSDAO Is Nothing Then Throw New ArgumentNullException(NameOf(salesOrderSDAO))
        If salesInvoiceSDAO Is Nothing Then Throw New ArgumentNullException(NameOf(salesInvoiceSDAO))
        _salesOrderSDAO = salesOrderSDAO
        _salesInvoiceSDAO = salesInvoiceSDAO
    End Sub

    ''' <summary>
    ''' An unknown document number throws. An order that cannot be invoiced returns a DTO with only
    ''' CanPrintInvoice set to False.
    ''' </summary>
    Public Function GetSopInvoice(documentNumber As String) As SOPInvoiceDTO Implements ISopReport.GetSopInvoice
        Dim response As New SOPInvoiceDTO
        Dim orderReturn As SOPOrderReturn = _salesOrderSDAO.FindSalesOrder(documentNumber)
        If orderReturn Is Nothing Then Throw New Exception($"Invalid document number {documentNumber}")

        ' We do not use allocation and issue
        ' Therefore readyForInvoicePrint will be true if:
        ' 1. It is approved and not invoiced
        ' 2. and the items have not been issued [all items are still in ReadyForInvoicePrintOnly true]
        Dim readyForAnswer As Boolean = orderReturn.ReadyForInvoicePrint AndAlso orderReturn.LinesReadyToPrint.Count = orderReturn.Lines.Count

        ' is it partially approved?
        ' can be printed when:
        ' 1. approved but not fully invoiced and not partially issued -> sb
        ' 2. approved but not fully invoiced and partially issued -> orderReturn.LinesReadyToPrint.Count -> sb
        ' 3. approved but partially invoiced and all items are issued totally or partially -> handled by PrintInvoice()
        response.CanPrintInvoice = readyForAnswer OrElse orderReturn.IsFullyInvoiced OrElse orderReturn.IsPartiallyInvoiced
        If response.CanPrintInvoice <> True Then
            Return response
        End If

        ' readyForAnswer is passed as isFirstTime, so an invoiced order that is not ready for
        ' print takes the reprint path.
        Return PrintInvoice(response, orderReturn, readyForAnswer)
    End Function

    ''' <param name="isFirstTime">is this first time generate the pdf, false then it should be reprint</param>
    Private Function PrintInvoice(sopInvoiceDto As SOPInvoiceDTO, orderReturn As SOPOrderReturn, isFirstTime As Boolean) As SOPInvoiceDTO
        Dim orderNumber As String = orderReturn.DocumentNo
        Dim invoice As SOPOrderItemInvoiceItemView = Nothing
        Dim coordinator As SOPPrintInvCredCoordinator = Nothing
        ' The Finally block clears locks and disposes the coordinator on every exit, including the
        ' early Nothing returns and exceptions.
        Try
            coordinator = GetSOPPrintCoordinator(orderNumber)
            If coordinator Is Nothing Then
                Return Nothing
            End If
            Dim reportCriteria As Criteria = CreateCriterion()
            Dim invoiceReport As Report

            If isFirstTime Then
                coordinator.PrepareInvoiceCreditsToPrint(False)
                ' Only the first prepared item is used, because the coordinator is filtered to
                ' this single order number.
                invoiceReport = PopulateLayoutAndReport(reportCriteria, coordinator.PreparedItems.First)
            Else
                ' in reprint phase
                coordinator.PrepareInvoiceCreditsToPrint(True)
                ' Reprint path: it finds the posted invoice number for the order, then loads the
                ' reprint item for that invoice number.
                Dim preparedInvoices As New SOPOrderItemInvoiceItemViews
                preparedInvoices.Query.Filters.Add(New Filter("DocumentNo", orderNumber))
                invoice = preparedInvoices.First
                Dim reprintInvoice As New SOPReprintInvCredItems
                reprintInvoice.Query.Filters.Add(New Filter("InvoiceCreditNo", invoice.SOPInvoiceDocumentNo))
                ' When no reprint item exists for the invoice number, Nothing is returned instead
                ' of a DTO.
                If reprintInvoice.First Is Nothing Then
                    Return Nothing
                End If

                ' repopulate invoice items
                coordinator.PopulateReprintItems(New List(Of SOPReprintInvCredItem) From {reprintInvoice.First})
                invoiceReport = PopulateLayoutAndReport(reportCriteria, coordinator.PreparedReprintItems.First)
            End If
            Dim outputFolder As String = Path.Combine(Directory.GetParent(AppDomain.CurrentDomain.BaseDirectory).FullName, "SOPInvoices")
            ' The folder is created on demand, so a first request on a new install does not fail.
            If Not Directory.Exists(outputFolder) Then
                Directory.CreateDirectory(outputFolder)
            End If
            ' A new GUID name on each call stops concurrent requests from overwriting each other's
            ' PDF.
            Dim fileName As String = Path.Combine(outputFolder, String.Format("{0}.pdf", Guid.NewGuid))

            ' Delete the file if it exists.
            If File.Exists(fileName) Then
                File.Delete(fileName)
            End If

            ' always generate the s200 system
            RunReport(fileName, invoiceReport)
            ' Only a first print runs the report a second time with no output file name. A reprint
            ' produces only the PDF file.
            If isFirstTime Then
                RunReport(String.Empty, invoiceReport)
            End If

            ' On a first print, invoice is still Nothing here. The posted invoice is looked up
            ' after the report has run.
            If invoice Is Nothing Then
                Dim postedInvoices As New SOPOrderItemInvoiceItemViews
                postedInvoices.Query.Filters.Clear()
                postedInvoices.Query.Filters.Add(New Filter("DocumentNo", orderNumber))
                invoice = postedInvoices.First
            End If

            sopInvoiceDto.OrderDocumentNumber = invoice.DocumentNo
            sopInvoiceDto.SOPInvoiceDocumentNumber = invoice.SOPInvoiceDocumentNo

            ' plot invoice agains the purchase order
            Dim orderDetails = _salesOrderSDAO.GetSalesOrder(orderNumber)
            If orderDetails Is Nothing Then Throw New Exception($"Invalid order number:{orderNumber}")
            sopInvoiceDto.OrderDetails = orderDetails

            ' get against the invoiceId
            sopInvoiceDto.InvoiceDetails = _salesInvoiceSDAO.GetTransaction(CLng(sopInvoiceDto.SOPInvoiceDocumentNumber), GetTransactionNominalAnalysisEnum.All)
            sopInvoiceDto.PDF = File.ReadAllBytes(fileName)

            ' Delete the file after reading it.
            If File.Exists(fileName) Then
                File.Delete(fileName)
            End If

            Return sopInvoiceDto
        Catch ex As Exception
            Throw
        Finally
            ' Clearing the locking coordinator before disposal drops the order locks taken in
            ' LockOrder.
            If coordinator IsNot Nothing Then
                coordinator.LockingCoordinator.Clear()
                coordinator.Dispose()
            End If
        End Try
    End Function

    ''' <summary>
    ''' Setting From and To to the same number narrows the coordinator to exactly this order before
    ''' locking.
    ''' </summary>
    Private Function GetSOPPrintCoordinator(documentNumber As String) As SOPPrintInvCredCoordinator
        Dim coordinator As New SOPPrintInvCredCoordinator
        coordinator.ClearCriteria()
        coordinator.OrderNumberFrom = documentNumber
        coordinator.OrderNumberTo = documentNumber
        coordinator.DoPrintInvoices = True
        coordinator.ApplyFilters()
        If Not LockOrder(coordinator) Then
            coordinator.LockingCoordinator.Clear()
            coordinator.Dispose()
            Return Nothing
        End If
        Return coordinator
    End Function

    ''' <summary>
    ''' Creates one concurrency lock per filtered order, keyed by "SOPOrder" and the order ID.
    ''' Returns True only when every entry is locked.
    ''' </summary>
    Private Function LockOrder(coordinator As SOPPrintInvCredCoordinator) As Boolean

        For Each orderView As SOPOrderItemView In coordinator.FilteredOrderList
            Dim pKey As New ConcurrencyLockKey("SOPOrder", orderView.SOPOrderReturn.ToString)
            Dim pLock As ConcurrencyLock = coordinator.LockingCoordinator.CreateConcurrencyLock(pKey)
            pLock.AddFieldValue(orderView.DocumentNo)
            pLock.AddFieldValue(orderView.DocumentDate.ToShortDateString)
            pLock.AddFieldValue(orderView.AccountReference)
            pLock.AddFieldValue(orderView.AccountName)
            pLock.AddFieldValue(orderView.DocumentValue.ToString)
        Next
        coordinator.LockingCoordinator.Lock()
        Return coordinator.LockingCoordinator.AllEntriesAreLocked
    End Function

    ''' <summary>
    ''' setup report layout here which is similar to s200 object
    ''' </summary>
    Private Function CreateCriterion() As Criteria
        ' PopulateLayoutAndReport sets values on Item(1), so these two entries must stay in this
        ' order.
        Dim reportCriteria As New Criteria
        reportCriteria.Add.Name = "UseAlternativeLayout"
        reportCriteria.Add.Name = "Key_SOPInvoiceCredits_SOPInvoiceCreditID"
        Return reportCriteria
    End Function

    ''' <summary>
    ''' Builds a PDF report using the layout version named by the prepared item, filtered to its
    ''' invoice credit ID. Returns Nothing when no layout version matches.
    ''' </summary>
    Private Function PopulateLayoutAndReport(reportCriteria As Criteria, preparedItem As SOPInvCredPreparedItem) As Report

        ' we look invoiceCreditID, but since we are only interested the latest, the preparedItem, if any, shall be unique
        ' where the preparedItem.InvoiceCreditID <> 0
        Dim layouts As New SYSDocumentLayoutVersions
        Dim layout As SYSDocumentLayoutVersion
        Dim layoutSelected As SYSDocumentLayoutVersion = Nothing
        Dim invoiceCreditIDs As New List(Of Object)
        ' At most one ID is collected, because the loop exits on the first matching layout.
        For Each layout In layouts
            If preparedItem.SYSDocumentLayoutVersionID = layout.SYSDocumentLayoutVersionID Then
                invoiceCreditIDs.Add(preparedItem.InvoiceCreditID)
                layoutSelected = layout
                Exit For
            End If
        Next

        ' ignore reporting if there is no records found
        If invoiceCreditIDs.Count > 0 Then
            Dim newReport As Report = Sage.Accounting.Application.ReportingService.CreateReport
            reportCriteria.Item(1).Values = invoiceCreditIDs.ToArray
            newReport.OutputMode = OutputModeEnum.PDF
            newReport.FileName = "#" + layoutSelected.Layout
            newReport.Criteria = reportCriteria

            Return newReport
        End If

        ' Return nothing to indicate there is no report
        Return Nothing
    End Function

    ''' <summary>
    ''' run report
    ''' </summary>
    Private Sub RunReport(fileName As String, reportToRun As Report)
        ' An empty file name is passed for the first-print run in PrintInvoice.
        reportToRun.OutputFileName = fileName
        reportToRun.Run()
    End Sub
End Class
