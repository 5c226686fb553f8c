/*
 * Prints one sales order's invoice to a PDF file and returns that order's data. GetSOPInvoice
 * gathers three facts: any existing invoice view, the order's ready-for-invoice-print flag, and a
 * print coordinator that GetSOPPrintCoordinator and LockOrder filter and lock to that one order.
 * From these it picks a new invoice, a reprint or no output. CreateCriterion and
 * PopulateLayoutAndReport build the report and RunReport runs it. Whenever a coordinator was
 * obtained, it is cleared and disposed in a finally block.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using Sage.Accounting.Common;
using Sage.Accounting.Reporting;
using Sage.Accounting.SOP;
using Sage.Accounting.SOP.Views;
using Prilelia.Sage200.Finance.Server.SOP;
using ParamArrayAttribute = System.ParamArrayAttribute;
using Sage.Common.Collections.Generic;
using Prilelia.Sage200.Finance.Server.Types.OrderProcessing.Header;

namespace Prilelia.Sage200.SalesOrder.Server
{
    public class SOPReport
    {
        /// <summary>
        /// Must be set before GetSOPInvoice is called; it supplies the ready-for-print flag and the
        /// order data that is returned.
        /// </summary>
        public ISalesOrderSDAO SalesOrderSDAO { get; set; }

        public OrderDTO GetSOPInvoice(string documentNumber)
        {
            var sopInvoice = new SOPOrderItemInvoiceItemViews();
            sopInvoice.Query.Filters.Add(new Sage.ObjectStore.Filter("DocumentNo", documentNumber));
            // Null when no invoice view has this document number; only the reprint path below
            // needs a non-null view.
            var sopInvoiceView = sopInvoice.First;

            var sopOrders = SalesOrderSDAO.FindSalesOrder(documentNumber);
            var readyToPrint = sopOrders.ReadyForInvoicePrint;
            sopOrders.Dispose();

            SOPPrintInvCredCoordinator sopCoordinator = null;
            try
            {
                sopCoordinator = this.GetSOPPrintCoordinator(documentNumber);
                if (sopCoordinator == null)
                {
                    // Null means not every order could be locked, and GetSOPPrintCoordinator has
                    // already disposed that coordinator, so the finally block has nothing to
                    // release.
                    return null;
                }

                if (sopCoordinator.FilteredOrderList.IsEmpty && !readyToPrint && sopInvoiceView == null)
                {
                    return null;
                }

                Report invoicesReport;
                var criteria = this.CreateCriterion();

                // New invoice: the order is flagged ready and the filter found it.
                // PrepareInvoiceCreditsToPrint(false) fills PreparedItems, and only the first
                // prepared item is reported.
                if (readyToPrint && !sopCoordinator.FilteredOrderList.IsEmpty)
                {
                    sopCoordinator.PrepareInvoiceCreditsToPrint(false);
                    invoicesReport = this.PopulateLayoutAndReport(criteria, sopCoordinator.PreparedItems.First);
                }
                else if (!readyToPrint && sopCoordinator.FilteredOrderList.IsEmpty && sopInvoiceView != null)
                {
                    // Reprint: the order is neither ready nor in the filtered list but already has
                    // an invoice, so the reprint item is looked up by that invoice's number.
                    var reprintInvoice = new SOPReprintInvCredItems();
                    reprintInvoice.Query.Filters.Add(new Sage.ObjectStore.Filter("InvoiceCreditNo", sopInvoiceView.SOPInvoiceDocumentNo));
                    if (reprintInvoice.First == null)
                    {
                        return null;
                    }
                    sopCoordinator.PopulateReprintItems(new List<SOPReprintInvCredItem> { reprintInvoice.First }.ToList());
                    invoicesReport = this.PopulateLayoutAndReport(criteria, sopCoordinator.PreparedReprintItems.First);
                }
                else
                {
                    // Any other mix, for example ready to print but absent from the filtered list,
                    // returns null without writing a file.
                    return null;
                }

                // The full path of the fixed folder keeps its trailing separator, so the prefix
                // test below passes only for files inside that folder; a document number such as
                // ..\x resolves outside it and is rejected.
                string outputFolder = Path.GetFullPath(@"C:\log\");
                string fileName = Path.GetFullPath(Path.Combine(outputFolder, documentNumber + ".pdf"));
                if (!fileName.StartsWith(outputFolder, StringComparison.OrdinalIgnoreCase))
                {
                    throw new ArgumentException("Invalid document number: " + documentNumber, "documentNumber");
                }

                this.RunReport(fileName, invoicesReport);
                return SalesOrderSDAO.GetSalesOrder(documentNumber);
            }
            finally
            {
                if (sopCoordinator != null)
                {
                    // Clearing the locking coordinator before Dispose releases the locks LockOrder
                    // took, on the success, null-return and exception paths alike.
                    sopCoordinator.LockingCoordinator.Clear();
                    sopCoordinator.Dispose();
                }
            }

        }

        private SOPPrintInvCredCoordinator GetSOPPrintCoordinator(string documentNumber)
        {
            var sopCoordinator = new SOPPrintInvCredCoordinator();

            // Setting both order-number bounds to the same value makes ApplyFilters keep only that
            // document, with invoice printing selected.
            sopCoordinator.ClearCriteria();
            sopCoordinator.OrderNumberFrom = documentNumber;
            sopCoordinator.OrderNumberTo = documentNumber;
            sopCoordinator.DoPrintInvoices = true;
            sopCoordinator.ApplyFilters();

            // Emptying the held items first means the lock call in LockOrder starts from no
            // previously held items.
            sopCoordinator.LockingCoordinator.LockedItems.Clear();

            if (!LockOrder(sopCoordinator))
            {
                sopCoordinator.LockingCoordinator.Clear();
                sopCoordinator.Dispose();
                return null;
            }
            return sopCoordinator;
        }

        /// <summary>
        /// Returns false when some entries could not be locked, and then nothing is printed.
        /// </summary>
        private bool LockOrder(SOPPrintInvCredCoordinator coordinator)
        {
            // Each filtered order gets one lock keyed by "SOPOrder" and its SOPOrderReturn value,
            // carrying the document number, date, account reference, account name and value as
            // field values.
            foreach (SOPOrderAndReturnItem item in coordinator.FilteredOrderList)
            {
                var lockKey =  new ConcurrencyLockKey("SOPOrder", item.SOPOrderReturn.ToString());
                ConcurrencyLock concurrencyLock = coordinator.LockingCoordinator.CreateConcurrencyLock(lockKey);
                concurrencyLock.AddFieldValue(item.DocumentNo.ToString());
                concurrencyLock.AddFieldValue(item.DocumentDate.ToShortDateString());
                concurrencyLock.AddFieldValue(item.AccountReference.ToString());
                concurrencyLock.AddFieldValue(item.AccountName.ToString());
                concurrencyLock.AddFieldValue(item.DocumentValue.ToString());
            }
            // All locks are requested together, and the method reports true only when every entry
            // ended up locked.
            coordinator.LockingCoordinator.Lock();
            return coordinator.LockingCoordinator.AllEntriesAreLocked;
        }

        private Criteria CreateCriterion()
        {
            Criteria criteria = new Criteria();
            // The order of the Add calls matters: PopulateLayoutAndReport writes the
            // invoice/credit IDs into criteria[1], this second criterion, and leaves the first
            // without values.
            criteria.Add().Name = "UseAlternativeLayout";
            criteria.Add().Name = "Key_SOPInvoiceCredits_SOPInvoiceCreditID";
            return criteria;
        }

        private Report PopulateLayoutAndReport(Criteria criteria, SOPInvCredPreparedItem preparedItem)
        {
            var printLayout = new SYSDocumentLayoutVersions();
            SYSDocumentLayoutVersion layoutVersionToUse = null;
            var invoiceCreditIDs = new List<Object>();
            // Looks for the layout version whose ID matches the prepared item; on a match, that
            // item's invoice/credit ID becomes the only criterion value, and with no match null is
            // returned.
            foreach (SYSDocumentLayoutVersion layoutVersion in printLayout)
            {
                if (preparedItem.SYSDocumentLayoutVersionID == layoutVersion.SYSDocumentLayoutVersionID)
                {
                    invoiceCreditIDs.Add(preparedItem.InvoiceCreditID);
                    layoutVersionToUse = layoutVersion;
                    break;
                }
            }

            if (invoiceCreditIDs.Count > 0)
            {
                var invoiceCreditReport = Sage.Accounting.Application.ReportingService.CreateReport();
                criteria[1].Values = invoiceCreditIDs.ToArray();
                invoiceCreditReport.OutputMode = OutputModeEnum.ToFile;
                invoiceCreditReport.FileName = "#" + layoutVersionToUse.Layout;
                invoiceCreditReport.Criteria = criteria;
                return invoiceCreditReport;
            }
            return null;
        }

        private void RunReport(string fileName, Report report)
        {
            report.OutputFileName = fileName;
            report.Run();
        }

    }


}
