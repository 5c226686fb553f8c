/*
 * Exposes sales return operations on top of the shared order server base: reading returns by
 * document number, reading sales orders shaped as returns, saving by posting, recalculating prices
 * and printing. The read methods first call RegisterInstancesAndReset and then check access before
 * touching the returns data access object. A null list of requested codes yields null rather than
 * an empty list. Printing goes through the injected printing service when one is present.
 * Otherwise it loads each return, runs a Sage report in preview filtered on their primary keys,
 * and disposes the loaded returns afterwards.
 */
using System;
using System.Collections.Generic;
using System.Runtime.Serialization;
using Prilelia.API.Common.Licence;
using Prilelia.DTO.Base;
using Prilelia.Sage200.Finance.Server;
using Prilelia.Sage200.Finance.Server.Core;
using Prilelia.Sage200.Finance.Server.Quotation;
using Prilelia.Sage200.Finance.Server.SOP;
using Prilelia.Sage200.Finance.Server.Stock;
using Prilelia.Sage200.Finance.Server.Types.OrderProcessing.Header;
using Prilelia.Sage200.Finance.Server.Types.SalesOrder.Header;
using Prilelia.Sage200.Finance.Server.Validation.SOP.Groups;
using Prilelia.Sage200.Finance.Server.Validation.SOP.Order;
using Prilelia.Sage200.Finance.Types;
using Prilelia.Sage200.Finance.Types.Browse;
using Prilelia.Sage200.SalesOrder.Server.Returns.Validation;
using Prilelia.Sage200.Server.Core;
using Prilelia.Sage200.Server.Types;
using Prilelia.Sage200.Types;
using Sage.Accounting;
using Sage.Accounting.Reporting;
using Sage.Accounting.SOP;

namespace Prilelia.Sage200.SalesOrder.Server.Returns
{
    [DataContract]
    public class SalesReturnsServerAPI : SOPServerAPIBase<ISalesOrderReturnSDAO>, ISalesReturnsAPI
    {
        /// <summary>
        /// May be null; PrintItems then falls back to running the Sage report directly.
        /// </summary>
        private readonly IPrintingService _printingService;

        protected override string OrderTypeDesc => "Return";

        public SalesReturnsServerAPI(
            IAPIServiceAggregate apiServiceAggregate,
            SOPDeleteLineValidator sopDeleteLineValidator,
            ISalesOrderReturnSDAO salesOrderReturnSDAO,
            IOpportunityHelper opportunityHelper,
            SalesOrderValidatorGroupBase salesOrderValidatorGroup,
            TraceableWarningValidator traceableWarningValidator,
            IStockSDAO stockSDAO,
            ITaxCodesAndTypesSDAO taxCodesAndTypesSDAO,
            IPrintingService printingService)
            : base(apiServiceAggregate, sopDeleteLineValidator, salesOrderReturnSDAO, opportunityHelper,
                salesOrderValidatorGroup, traceableWarningValidator,stockSDAO,taxCodesAndTypesSDAO)
        {
            _printingService = printingService;
        }

        protected override ModuleTypeEnum CurrentModule => ModuleTypeEnum.SalesReturns;

        protected override LicenceService LicenceServiceFactory() =>
            InternalLicenceServiceFactory<SalesReturnsExLicence, SalesReturnsLicence>();

        public List<OrderDTO> GetReturnsByDocumentNumbers(OrderDataServiceArgs dataArgs)
        {
            RegisterInstancesAndReset();
            // The access check comes before the null-codes check, so a caller without enquire
            // rights gets the exception even when no codes are requested.
            if (!ModuleAccessCheck.CanEnquire())
                throw new Sage200AccessException("You cannot view returns.");
            if (dataArgs.GetTheseCodes == null)
                return null;
            return SOPDAO.GetSalesReturns(dataArgs);
        }

        /// <summary>
        /// Routes the base class's generic lookup to the return lookup, so generic callers also
        /// pass through the enquire check.
        /// </summary>
        public override List<OrderDTO> GetMainEntityByDocumentNumbers(OrderDataServiceArgs orderDataServiceArgs) =>
            GetReturnsByDocumentNumbers(orderDataServiceArgs);

        public List<OrderDTO> GetSalesOrderAsReturnsByDocumentNumbers(OrderDataServiceArgs dataArgs)
        {
            RegisterInstancesAndReset();

            // Reading sales orders as returns is gated by the sales order view permission, not by
            // the return enquire right.
            if (!CanEnquireSalesOrders())
                throw new Sage200AccessException("You cannot view returns.");
            if (dataArgs.GetTheseCodes == null)
                return null;
            return SOPDAO.GetSalesOrdersAsReturns(dataArgs);
        }

        /// <summary>
        /// Public so it can be called on its own, which is why it resets instances itself; when
        /// reached from GetSalesOrderAsReturnsByDocumentNumbers, the reset runs twice.
        /// </summary>
        public bool CanEnquireSalesOrders()
        {
            RegisterInstancesAndReset();
            return ModuleAccessCheck.IsAllowed("Sage.MMS.SOP.ViewSalesOrderForm");
        }

        /// <summary>
        /// Saving a return means posting it; the cast throws InvalidCastException if the object is
        /// not a SOPReturn.
        /// </summary>
        protected override void InternalSaveSalesItem(SOPOrderReturn sopOrder, SalesOrderDTOBase salesOrderDto)
        {
            ((SOPReturn)sopOrder).Post(true);
        }

        public override SOPOrderReturn GetSageObjectForCalculatePrices(OrderDTO dto)
        {
            // Reuses the Sage object already attached to the DTO, so pending edits are priced;
            // only when none is attached is the return reloaded by document number.
            if (dto.SageObject != null)
                return (SOPReturn)dto.SageObject;
            else
                return SOPDAO.FindSalesOrderReturn(dto.DocumentNo);
        }

        public override void ConfirmForCalculatePrices(SOPOrderReturn salesOrder) =>
            ((SOPReturn)salesOrder).CalculateValues();

        public List<SOPOrderReturn> GetPrintSOPReturn(List<string> documentNos)
        {
            var returns = new List<SOPOrderReturn>();
            foreach (string documentNo in documentNos)
            {
                SOPOrderReturn @return = SOPDAO.FindSalesOrderReturn(documentNo);
                if ((@return == null))
                {
                    // Stops at the first unknown number, so the caller gets either every requested
                    // return or an exception.
                    throw new Exception("Invalid return number:" + documentNo);
                }
                returns.Add(@return as SOPReturn);
            }
            return returns;
        }

        public override bool PrintItems(List<string> documentNos, string useLayout)
        {
            bool returnResult;
            List<SOPOrderReturn> returns;
            if (this._printingService != null)
            {
                var printableObject = new CommonPrintObject { DocumentNos = documentNos, Layout = useLayout };
               // With a printing service, its result is returned directly and no returns are
               // loaded here.
               return _printingService.PrintReport(CurrentModule, printableObject);
            }
            
            returnResult = false;
            // Loading happens before the try, so an invalid document number propagates as an
            // exception instead of producing a false result.
            returns = this.GetPrintSOPReturn(documentNos);
            try
            {
                // An empty document list runs no report but still reports success.
                if ((returns.Count > 0))
                {
                    Report rpt = Sage.Accounting.Application.ReportingService.CreateReport();
                    Criteria crit = new Criteria();
                    Criterion c = crit.Add();
                    // One criterion carries every primary key, so for example three document
                    // numbers produce three key values and a single report run covering all three.
                    c.Name = "Key_SOPOrderReturns_SOPOrderReturnID";
                    var values = new List<object>();
                    foreach (var SOPOrderReturn in returns)
                    {
                        values.Add(SOPOrderReturn.PrimaryKey);
                    }
                    c.Values = values.ToArray();
                    rpt.FileName = useLayout;
                    rpt.OutputMode = OutputModeEnum.Preview;
                    rpt.Criteria = crit;
                    rpt.Run();
                }

                returnResult = true;
            }
            finally
            {
                // Runs even if the report throws, releasing each loaded Sage object and clearing
                // its slot.
                if (returns != null)
                {
                    for (int i = 0; i <= (returns.Count - 1); i++)
                    {
                        returns[i].Dispose();
                        returns[i] = null;
                    }
                }
            }
            return returnResult;
        }

        /// <summary>
        /// For account A001 as the second of five, this gives "Saving sales return for an account
        /// A001 (2/5)".
        /// </summary>
        protected override string GetProgressMessage(SalesOrderDTOBase dto, int currentRecord, int totalOrders)
        {
            return
                $"Saving sales return for an account {dto.Account} ({currentRecord}/{totalOrders})";
        }
    }
}
