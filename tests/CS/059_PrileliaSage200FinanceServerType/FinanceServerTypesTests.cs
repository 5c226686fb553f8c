/*
 * Checks DTO behaviour that needs no Sage session. It covers how a PLInvoiceDTO's ITransactionDate
 * maps to InvoiceDate, how a sales invoice learns its batch when added to it, how a stock item
 * keeps two Sage objects apart, how customer download groups follow call order, how LineType names
 * alias, and which field CodeOrDescription reports.
 */
using System;
using System.Linq;
using Prilelia.Sage200.Finance.Server.Types;
using Prilelia.Sage200.Finance.Server.Types.OrderProcessing.Detail;
using Prilelia.Sage200.Finance.Server.Types.SalesInvoice;
using Prilelia.Sage200.Finance.Server.Types.SalesLedger;
using Prilelia.Sage200.Finance.Server.Types.SalesOrder.Detail;
using Prilelia.Sage200.Server.Types.Interfaces;
using Xunit;

namespace Prilelia.Tests.Sage200FinanceServerTypes
{
    public class FinanceServerTypesTests
    {
        // The transaction date rules read an invoice's date through ITransactionDate.
        [Fact]
        public void InvoiceTransactionDateIsItsInvoiceDate()
        {
            var invoice = new PLInvoiceDTO { InvoiceDate = new DateTime(2024, 3, 31) };
            // Reading and writing go through the interface. The second assertion shows the setter
            // writes back to InvoiceDate.
            ITransactionDate dated = invoice;
            Assert.Equal(new DateTime(2024, 3, 31), dated.TransactionDate);
            dated.TransactionDate = new DateTime(2024, 4, 1);
            Assert.Equal(new DateTime(2024, 4, 1), invoice.InvoiceDate);
        }

        // The duplicate reference check looks at the other invoices of the same batch.
        [Fact]
        public void InvoiceKnowsTheBatchItIsIn()
        {
            var batch = new SalesInvoiceBaseDTO();
            var invoice = new SalesInvoiceDTO();
            batch.SalesInvoiceList.Add(invoice);
            // Adding the invoice to SalesInvoiceList is all it takes to set LedgerBaseDTO.
            // Assert.Same checks it is the very batch object.
            Assert.Same(batch, invoice.LedgerBaseDTO);
        }

        // Saving a stock item reads the item from SageObject and the unit from UOMSageObject.
        [Fact]
        public void StockItemKeepsItsSageObjectApartFromItsUnit()
        {
            var stock = new StockDto();
            object item = new object(), unit = new object();
            ((ISageObject)stock).SageObject = item;
            stock.UOMSageObject = unit;
            Assert.Same(item, stock.SageObject);
            // Setting SageObject left UOMSageObject untouched.
            Assert.Same(unit, stock.UOMSageObject);
        }

        [Fact]
        public void CustomerDownloadCanAskForTheExtraGroup()
        {
            var options = new CustomerDownloadOptions();
            options.IncludeExtra();
            options.IncludeAnalysisCodes();
            // Groups keeps call order, under the names "Extra" and "AnalysisCode".
            Assert.Equal(new[] { "Extra", "AnalysisCode" }, options.Groups);
        }

        // The line type setter and the ignore rules name the kinds of line differently.
        [Fact]
        public void OrderLinesAreTheirKindUnderEveryName()
        {
            // Each pair has equal values, so a comparison against either name matches the same
            // lines.
            Assert.Equal(LineType.Standard, LineType.Normal);
            Assert.Equal(LineType.AdditionalCharges, LineType.AdditionalCharge);
            Assert.Equal(LineType.FreeText, LineType.NonStockItem);
            Assert.Equal(LineType.Comment, LineType.CommentText);
            var line = new SalesOrderItemDTO { ItemDescription = "Delivery by courier" };
            // With no Code set, the item description is returned; once Code is set, Code wins.
            Assert.Equal("Delivery by courier", line.CodeOrDescription);
            line.Code = "CAR001";
            Assert.Equal("CAR001", line.CodeOrDescription);
        }
    }
}
