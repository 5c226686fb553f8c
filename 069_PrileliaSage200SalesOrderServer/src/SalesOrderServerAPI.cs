/*
 * Serves sales orders on top of the shared order-processing base class, which receives the DAO,
 * validators and services. Reads pass an enquiry permission check and then go through the base
 * SOPDAO: GetSalesOrdersByDocumentNumbers returns order DTOs, while GetPrintSOPOrder and GetOrders
 * return the Sage order objects. PrintItems either hands the document numbers to the injected
 * printing service or, when none was given, runs a print report over the orders' primary keys and
 * disposes every order afterwards. CurrentModule identifies the sales order module to the base
 * class and to the printing service.
 */
using System.Collections.Generic;
using Autofac;
using Prilelia.API.Common.Validation;
using Prilelia.API.Types;
using Prilelia.DTO.Base;
using Prilelia.Sage200.Finance.Server.Quotation;
using Prilelia.Sage200.Finance.Server.SOP;
using Prilelia.Sage200.Finance.Server.Validation.SOP.Groups;
using Prilelia.Sage200.Finance.Server.Validation.SOP.Order;
using Prilelia.Sage200.Server.Core;
using Prilelia.Sage200.Server.Types.Interfaces;
using Prilelia.Sage200.Types;
using Prilelia.Sage200.Finance.Server;
using Prilelia.Sage200.Finance.Server.OrderProcessing;
using Prilelia.Sage200.Finance.Server.Stock;
using Prilelia.Sage200.Finance.Server.Types.SalesOrder;
using Prilelia.Sage200.Finance.Server.Types.SalesOrder.Detail;
using Prilelia.Sage200.Finance.Server.Types.SalesOrder.Header;
using Prilelia.Sage200.Finance.Server.Validation;
using Prilelia.Sage200.Finance.Server.Validation.SOP;
using Prilelia.Sage200.Finance.Types;
using Prilelia.Sage200.Finance.Types.SalesOrder;
using Prilelia.Sage200.Finance.Types.Browse;
using Prilelia.Sage200.Server.Types;
using Prilelia.Sage200.Types.DAO;
using Sage.Accounting.Reporting;
using Sage.Accounting.SOP;
using ISalesOrderSDAO = Prilelia.Sage200.Finance.Server.SOP.ISalesOrderSDAO;
using Microsoft.VisualBasic;
using System;
using System.Linq;
using Prilelia.Sage200.Finance.Server.Types.OrderProcessing.Header;
using Prilelia.Sage200.Finance.Server.Types.OrderProcessing.Detail;
using SOPOrder = Sage.Accounting.SOP.SOPOrder;
using Sage.Accounting.Common;
using Sage.Accounting.SOP.Views;
using Sage.ObjectStore;
using Prilelia.Sage200.Types.Interfaces;

namespace Prilelia.Sage200.SalesOrder.Server
{
    /// <summary>
    ///     Server API for sales orders
    /// </summary>
    public class SalesOrderServerAPI : SOPServerAPIBase<ISalesOrderSDAO>
        , ISalesOrderAPI
    {
        /// <summary>
        /// May be null; PrintItems checks it to choose between the external printing service and
        /// printing a report locally.
        /// </summary>
        private readonly IPrintingService _printingService;

        /// <summary>
        /// </summary>
        /// <param name="apiServiceAggregate">Aggregation of API services</param>
        /// <param name="sopDeleteLineValidator">Validator for deleting a sop line</param>
        /// <param name="salesOrderSDAO">Sales Order DAO</param>
        /// <param name="opportunityHelper">Opportunity Helper</param>
        /// <param name="salesOrderValidatorGroup">Group of sales order validators</param>
        /// <param name="traceableWarningValidator">Validator for traceable item warnings</param>
        /// <param name="stockSDAO">Stock general DAO</param>
        /// <param name="taxCodesAndTypesSDAO">Tax Codes and Types DAO</param>
        /// <param name="printingService"></param>
        public SalesOrderServerAPI(
            IAPIServiceAggregate apiServiceAggregate,
            SOPDeleteLineValidator sopDeleteLineValidator,
            ISalesOrderSDAO salesOrderSDAO,
            IOpportunityHelper opportunityHelper,
            SalesOrderValidatorGroupBase salesOrderValidatorGroup,
            TraceableWarningValidator traceableWarningValidator,
            IStockSDAO stockSDAO,
            ITaxCodesAndTypesSDAO taxCodesAndTypesSDAO,
            IPrintingService printingService
            )
            : base(apiServiceAggregate, sopDeleteLineValidator,
                salesOrderSDAO, opportunityHelper, salesOrderValidatorGroup, traceableWarningValidator, stockSDAO,
                taxCodesAndTypesSDAO)
        {
            _printingService = printingService;
        }

        /// <summary>
        /// The module type
        /// </summary>
        protected override ModuleTypeEnum CurrentModule
        {
            // Also passed to the printing service in PrintItems as the module whose report is
            // printed.
            get { return ModuleTypeEnum.SalesOrder; }
        }

        /// <summary>
        /// Licences the Service Factory
        /// </summary>
        /// <returns><see cref="SalesOrderExLicence"/> or <see cref="SalesOrderLicence"/></returns>
        protected override Prilelia.API.Common.Licence.LicenceService LicenceServiceFactory()
        {
           // The two licence types are passed as generic arguments to the base helper, which
           // builds the licence service.
           return InternalLicenceServiceFactory<SalesOrderExLicence, SalesOrderLicence>();
        }

        /// <summary>
        /// Gets the sales orders to be printed
        /// </summary>
        /// <param name="documentNos"></param>
        /// <returns></returns>
        public virtual List<Sage.Accounting.SOP.SOPOrderReturn> GetPrintSOPOrder(List<string> documentNos)
        {
            
            // Permission is checked before any lookup, so a caller without enquiry rights gets an
            // access exception even for an empty list.
            if (!this.ModuleAccessCheck.CanEnquire())
                throw new Sage200AccessException("You cannot view sales orders.");
            var sopOrders = new List<SOPOrderReturn>();
            foreach (var documentNo in documentNos)
            {
                // Lookups run in list order, and the first unknown number throws so no list is
                // returned; duplicate numbers in the input give duplicate entries.
                var sopOrder = base.SOPDAO.FindSalesOrder(documentNo);
                if (sopOrder == null)
                    throw new Exception("Invalid order number:" + documentNo);

                sopOrders.Add((SOPOrderReturn)sopOrder);
            }

            return sopOrders;
        }

        /// <summary>
        /// Retrieves the Order list given an argument Document Numbers to be 
        /// retrieved.
        /// </summary>
        /// <param name="documentNos">Document Nos to be processed</param>        
        /// <returns>List of Sale Orders processed</returns>
        private List<SOPOrderReturn> GetOrders(
            List<String> documentNos)
        {
            // Runs before the permission check, as it does in GetSalesOrdersByDocumentNumbers.
            RegisterInstancesAndReset();

            if (!this.ModuleAccessCheck.CanEnquire())
                throw new Sage200AccessException("You cannot view orders..");

            var sopOrders = new List<SOPOrderReturn>();
            foreach (var documentNo in documentNos)
            {
                var sopOrder = base.SOPDAO.FindSalesOrder(documentNo);
                if (sopOrder == null)
                    throw new Exception("Invalid number:" + documentNo);

                // The found order is cast to SOPOrderReturn, the type the report and disposal code
                // in PrintItems work with.
                sopOrders.Add((SOPOrderReturn)sopOrder);
            }

            return sopOrders;
        }

        /// <summary>
        ///  Prints an Order or Return
        /// </summary>
        /// <param name="documentNos">Order/Return Document Nos</param>
        /// <param name="useLayout">Use alternative layout</param>
        /// <returns>True if printing succeeds</returns>
        public override bool PrintItems(List<String> documentNos, string useLayout)
        {
             // With a printing service present, the orders are neither looked up nor checked here;
             // the document numbers and layout go straight to the service, whose result is
             // returned.
             if (_printingService != null)
            {
                var printObject = new CommonPrintObject
                {
                    DocumentNos = documentNos,
                    Layout = useLayout
                };
                return _printingService.PrintReport(CurrentModule, printObject, "");
            }

            var result = false;
            // Done before the try block, so a lookup or permission failure throws before any
            // report is created.
            var sopOrders = this.GetOrders(documentNos);

            try
            {
                // An empty documentNos list skips the report but still returns true.
                if (sopOrders.Count > 0)
                {
                    var report = Sage.Accounting.Application.ReportingService.CreateReport();
                    var criteria = new Criteria();
                    Criterion criterion = criteria.Add();
                    // The report is keyed by order primary keys: for two document numbers, the
                    // criterion holds the two orders' primary keys in input order.
                    criterion.Name = "Key_SOPOrderReturns_SOPOrderReturnID";
                    var listOfIDs = new List<object>();
                    foreach (SOPOrderReturn order in sopOrders)
                        listOfIDs.Add(order.PrimaryKey);
                    criterion.Values = listOfIDs.ToArray();
                    // useLayout is used as the report file name exactly as given, and output goes
                    // to the printer.
                    report.FileName = useLayout;
                    report.OutputMode = OutputModeEnum.Print;
                    report.Criteria = criteria;
                    report.Run();
                }

                // Reached only when Run returns; if Run throws, the exception propagates after the
                // finally block, so the method either returns true or throws.
                result = true;
            }
            finally
            {
                if (sopOrders != null)
                {
                    // Every order object is disposed and its slot set to null, whether printing
                    // succeeded or threw.
                    for (int i = 0; i <= sopOrders.Count - 1; i++)
                    {
                        sopOrders[i].Dispose();
                        sopOrders[i] = null;
                    }
                }
            }

            return result;
        }

        protected override string GetProgressMessage(SalesOrderDTOBase dto, int currentRecord, int totalOrders)
        {
            // For account ABC as the third of ten orders this yields "Saving sales order for an
            // account ABC (3/10)".
            return string.Format("Saving sales order for an account {0} ({1}/{2})", dto.Account, currentRecord, totalOrders);
        }

        public override List<OrderDTO> GetMainEntityByDocumentNumbers(OrderDataServiceArgs orderDataServiceArgs)
        {
            // The base class's main-entity lookup resolves to the sales order lookup below.
            return GetSalesOrdersByDocumentNumbers(orderDataServiceArgs);
        }


        public List<OrderDTO> GetSalesOrdersByDocumentNumbers(OrderDataServiceArgs dataArgs)
        {
            RegisterInstancesAndReset();

            if (!this.ModuleAccessCheck.CanEnquire())
                throw new Sage200AccessException("You cannot view sales orders.");

            // A null code list returns null rather than an empty list, and this happens only after
            // the permission check has passed.
            if (dataArgs.GetTheseCodes == null)
            {
                return null;
            }

            return SOPDAO.GetSalesOrders(dataArgs);
        }
    }
}
