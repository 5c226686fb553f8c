/*
 * Sales quotation server API built on the shared SOP base class, which it tailors to quotations by
 * reporting the quotation module, saving through SOPQuote.Post and finding documents through the
 * quotation DAO. Delete, browse and convert calls first run RegisterInstancesAndReset and then
 * check module rights before touching data. ConvertQuoteToOrder runs the base Save and then
 * converts each saved quotation into an order, copying any conversion failures back onto the
 * caller's object. Printing either goes to an injected printing service or, when none is supplied,
 * runs a report directly over the quotations' primary keys.
 */
using Autofac;
using Autofac.Extras.DynamicProxy;
using Castle.DynamicProxy;
using Prilelia.API.Common.Licence;
using Prilelia.API.Common.Validation;
using Prilelia.API.Types;
using Prilelia.DTO.Base;
using Prilelia.DTO.Base.Core;
using Prilelia.Sage200.Finance.Server;
using Prilelia.Sage200.Finance.Server.Quotation;
using Prilelia.Sage200.Finance.Server.SOP;
using Prilelia.Sage200.Finance.Server.Stock;
using Prilelia.Sage200.Finance.Server.Types;
using Prilelia.Sage200.Finance.Server.Types.OrderProcessing.Header;
using Prilelia.Sage200.Finance.Server.Types.SalesLedger;
using Prilelia.Sage200.Finance.Server.Types.SalesOrder;
using Prilelia.Sage200.Finance.Server.Types.SalesOrder.Header;
using Prilelia.Sage200.Finance.Server.Validation.SOP;
using Prilelia.Sage200.Finance.Server.Validation.SOP.Groups;
using Prilelia.Sage200.Finance.Server.Validation.SOP.Order;
using Prilelia.Sage200.Finance.Types.Browse;
using Prilelia.Sage200.Server.Core;
using Prilelia.Sage200.Server.Types;
using Prilelia.Sage200.Types;
using Sage.Accounting.Reporting;
using Sage.Accounting.SOP;
using Sage.ObjectStore;
using System;
using System.Collections.Generic;
using System.Linq;
using System.Runtime.Serialization;

namespace Prilelia.Sage200.SalesOrder.Server.Quotation
{
    /// <summary>POCO type implementing     
    /// <see cref="Prilelia.Sage200.Finance.Types.ISalesQuotationAPI" />    
    /// </summary>
    [DataContract]
    public class SalesQuotationServerAPI : SOPServerAPIBase<ISalesQuotationDAO>, Prilelia.Sage200.Finance.Types.ISalesQuotationAPI
    {
        /// <summary>
        /// May be null; a null service makes PrintItems build and run the report itself.
        /// </summary>
        private readonly IPrintingService _printingService;
        /// <summary>Data services object to delete a sales quotation item</summary>
        private readonly SOPDeleteLineValidator _salesQuotationDeleteLineValidator;

        /// <inheritdoc />
        public SalesQuotationServerAPI(IAPIServiceAggregate apiServiceAggregate,
            SOPDeleteLineValidator salesQuotationDeleteLineValidator, 
            ISalesQuotationDAO quotationDAO,
            IOpportunityHelper opportunityHelper,
            SalesOrderValidatorGroupBase salesOrderValidatorGroup, 
            TraceableWarningValidator traceableWarningValidator, 
            IStockSDAO stockSDAO,
            ITaxCodesAndTypesSDAO taxCodesAndTypesSDAO,
            IPrintingService printingService)
            : base(apiServiceAggregate, salesQuotationDeleteLineValidator, quotationDAO, opportunityHelper, salesOrderValidatorGroup, traceableWarningValidator, stockSDAO, taxCodesAndTypesSDAO)
        {
            // The delete validator is required and checked here, while a null printing service is
            // accepted because PrintItems has a path for it.
            _salesQuotationDeleteLineValidator = salesQuotationDeleteLineValidator ?? throw new ArgumentNullException(nameof(salesQuotationDeleteLineValidator));
            _printingService = printingService;
        }

        /// <inheritdoc />
        protected override DTO.Base.ModuleTypeEnum CurrentModule
        {
            // Passed to the printing service in PrintItems and used by the base class to select
            // quotation behaviour.
            get { return DTO.Base.ModuleTypeEnum.SalesQuotation; }
        }

        /// <summary>Validates the deletion of quotation lines.</summary>
        /// <param name="dto"><see cref="OrderDTO" /> object defining actions to carry out.</param>
        /// <returns>Updated dto</returns>
        public override OrderDTO DeleteOrderItems(OrderDTO dto)
        {
            // Only validation runs in this method: no line is removed here, and the same dto
            // instance is returned after the validator has seen it.
            RegisterInstancesAndReset();
            if (!ModuleAccessCheck.CanAmend())
            {
                throw new Sage200AccessException("You cannot delete lines from sales orders.");
            }
            _salesQuotationDeleteLineValidator.Validate(dto);            
            return dto;
        }

        /// <inheritdoc />
        protected override void InternalSaveSalesItem(SOPOrderReturn sopOrder, SalesOrderDTOBase salesOrderDto)
        {
            ((SOPQuote)sopOrder).Post(true);
        }

        public List<Finance.Server.Types.SalesOrder.Header.QuotationDTO> GetSalesQuotes(OrderStatusFetchEnum salesOrderStatusFetchEnum, int opportunityId)
        {
            RegisterInstancesAndReset();
            // Either the amend right or the enquire right is enough to browse; a user with neither
            // gets Sage200AccessException.
            if (!ModuleAccessCheck.CanAmend() && !ModuleAccessCheck.CanEnquire())
            {
                throw new Sage200AccessException("You cannot browse quotations.");
            }
            // UseConnector comes from the base class and is passed through unchanged to the DAO
            // query.
            return SOPDAO.GetSalesQuotes(salesOrderStatusFetchEnum, opportunityId, UseConnector);
        }

        /// <summary>
        /// Explicit interface implementation, so it can only be called through ISalesQuotationAPI;
        /// it goes through GetSalesQuotes and therefore through the same reset and rights checks.
        /// </summary>
        List<Finance.Server.Types.SalesOrder.Header.QuotationDTO> Finance.Types.ISalesQuotationAPI.GetSalesQuotesByOpportunity(OrderStatusFetchEnum salesOrderStatusFetchEnum, int opportunityId)
        {
            return GetSalesQuotes(salesOrderStatusFetchEnum, opportunityId);
        }

        /// <summary>Saves the given quotation and converts it into a sales order.</summary>
        /// <returns>The passed in <paramref name="batchDTO" />, carrying any conversion errors.</returns>
        /// <param name="batchDTO">The BatchDTO to return.</param>
        public MainBusinessDTO ConvertQuoteToOrder(IMainBusinessObject batchDTO)
        {
            RegisterInstancesAndReset();

            // Save works on a batch, so the single incoming quotation is wrapped in a one-item
            // batch; the cast throws if the caller passes anything other than a QuotationDTO.
            var batch = new QuotationBaseDTO();
            batch.QuotationsList.Add((QuotationDTO)batchDTO);

            // Conversion runs only when Save reports no errors and no cancelled warnings, so a
            // quotation that failed to save is never converted.
            MainBusinessDTO ret = Save(batch);
            if (!ret.HasErrorsOrCancelledWarnings)
            {
                InternalConvertQuoteToOrder(batch);
            }

            // The caller's error list is replaced only when the wrapper batch holds at least one
            // error; otherwise whatever the caller already had is left as is.
            if (batch.ErrorList != null && batch.ErrorList.Count > 0)
            {
                batchDTO.ErrorList = batch.ErrorList;
            }

            // The caller's own object is returned, not ret, so ret is used only for the error
            // check above.
            return (MainBusinessDTO)batchDTO;
        }

        /// <summary>Converts each quotation in <paramref name="batchDTO" /> into an order
        /// and stores the new document number on the quotation.</summary>
        /// <returns>false if a conversion failed; the reasons are placed in the error list.</returns>
        /// <param name="batchDTO">The batch holding the quotations.</param>
        private bool InternalConvertQuoteToOrder(IMainBusinessObject batchDTO)
        {
            // The cast always succeeds on this path because ConvertQuoteToOrder passes a
            // QuotationBaseDTO.
            foreach (QuotationDTO order in ((QuotationBaseDTO)batchDTO).QuotationsList)
            {
                SOPOrder newOrder = null;
                SOPQuote oldOrder = null;

                try
                {
                    oldOrder = SOPDAO.FindQuotation(order.DocumentNo);
                    newOrder = oldOrder.ConvertToOrder(false);
                    newOrder.Post(true,true);

                    // The new document number gets assigned after the quotation is converted and posted to an order
                    order.DocumentNo = newOrder.DocumentNo;
                }
                catch (Sage.Accounting.Exceptions.Ex20574Exception)
                {
                    // Convert the conversion summary to error messages
                    List<ErrorMessageDTO> eList = new List<ErrorMessageDTO>();
                    // Handles this one Sage conversion exception: each entry of the quotation's
                    // conversion summary becomes an ErrorMessageDTO whose Description is that
                    // entry's ConversionDescription.
                    foreach (SOPOrderConversionSummaryItem item in oldOrder.OrderConversionSummary.ConversionSummaryItems)
                    {
                        eList.Add(new ErrorMessageDTO { Description = item.ConversionDescription });
                    }

                    // The first failed conversion replaces the batch error list and stops the
                    // loop, so later quotations in the batch are not converted.
                    // ConvertQuoteToOrder ignores the returned bool and reads only the error list.
                    batchDTO.ErrorList = eList;
                    return false;
                }
                catch (Exception)
                {
                    // newOrder is null if FindQuotation or ConvertToOrder threw, so Cancel runs
                    // only on an order that was created; quotations already converted earlier in
                    // the loop are not cancelled.
                    if (newOrder != null)
                    {
                        newOrder.Cancel();
                    }
                    throw;
                }
            }

            // Reached only after every quotation in the list has been converted and posted.
            return true;
        }

        /// <summary>
        /// Price calculation reuses a Sage object already attached to the dto, which must be a
        /// SOPQuote or the cast throws; otherwise the quotation is loaded by document number.
        /// </summary>
        public override Sage.Accounting.SOP.SOPOrderReturn GetSageObjectForCalculatePrices(OrderDTO dto)
        {
            if (dto.SageObject != null)
            {
                return (Sage.Accounting.SOP.SOPQuote)dto.SageObject;
            }
            return SOPDAO.FindQuotation(dto.DocumentNo);
        }        
         
        public override void ConfirmForCalculatePrices(SOPOrderReturn salesOrder)
        {
            ((SOPQuote)salesOrder).Confirm(true);
        }

        /// <summary>
        /// Needs only the enquire right. Quotes are loaded in the given order, and the first
        /// unknown document number throws.
        /// </summary>
        public List<SOPQuote> GetPrintSOPQuotes(List<string> documentNos)
        {
            if (!ModuleAccessCheck.CanEnquire())
            {
                throw new Sage200AccessException("You cannot view Sales Quotations.");
            }

            var orders = new List<Sage.Accounting.SOP.SOPQuote>();
            foreach (var documentNo in documentNos)
            {
                SOPQuote quote = SOPDAO.FindQuotation(documentNo);
                if (quote == null)
                { 
                    throw new Exception("Invalid order number:" + documentNo);
                }
                orders.Add(quote);
            }
            return orders;
        }

        /// <summary>Prints Sales Quote</summary>
        /// <param name="documentNos">list of quote document nos</param>
        /// <param name="useLayout">optional layout name</param>
        /// <returns>if true the operation was successful</returns>
        public override bool PrintItems(List<string> documentNos, string useLayout)
        {
            if (_printingService != null)
            {
                var printObject = new CommonPrintObject
                {
                    DocumentNos = documentNos,
                    Layout = useLayout
                };

                // With a printing service present, none of the quotations are loaded here; the
                // document numbers and layout are handed over as they are.
                return _printingService.PrintReport(CurrentModule, printObject, string.Empty);
            }
            // If the report throws, the exception escapes after the finally block, so this method
            // returns false only in theory and returns true on every normal exit.
            var success = false;
            var quotes = GetPrintSOPQuotes(documentNos);

            try
            {
                // An empty document list skips the report but still counts as success.
                if (quotes.Count > 0)
                {
                    var rpt = Sage.Accounting.Application.ReportingService.CreateReport();

                    var criteria = new Sage.Accounting.Reporting.Criteria();
                    Criterion criterion = criteria.Add();
                    // A single criterion on the order-return key carries the primary keys of every
                    // requested quote, so one report run prints them all.
                    criterion.Name = "Key_SOPOrderReturns_SOPOrderReturnID";
                    List<object> safeKeys = new List<object>();
                    foreach (var order in quotes)
                    {
                        safeKeys.Add(order.PrimaryKey);
                    }
                    criterion.Values = safeKeys.ToArray();                    

                    // useLayout is used as the report file name, and the output is sent to the
                    // printer.
                    rpt.FileName = useLayout;
                    rpt.OutputMode = OutputModeEnum.Printer;
                    rpt.Criteria = criteria;
                    rpt.Run();
                }
                success = true;
            }
            finally
            {
                // Each loaded quote is disposed and its slot cleared whether or not the report
                // ran.
                if (quotes != null)
                {
                    // ReSharper disable once ForCanBeConvertedToForeach
                    for (int count = 0; count <= quotes.Count - 1; count++)
                    {
                        quotes[count].Dispose();
                        quotes[count] = null;
                    }
                }
            }            
            return success;
        }

        protected override string GetProgressMessage(SalesOrderDTOBase dto, int currentRecord, int totalOrders)
        {
            // For account "ABC" as the 2nd of 5 records this yields "Saving sales quotation for an
            // account ABC (2/5)".
            return string.Format("Saving sales quotation for an account {0} ({1}/{2})", dto.Account, currentRecord, totalOrders);
        }

        /// <inheritdoc />
        protected override LicenceService LicenceServiceFactory()
        {
            return InternalLicenceServiceFactory<SalesQuotationExLicence, SalesQuotationLicence>();
        }

        /// <summary>
        /// This and the next three members delegate straight to the opportunity helper with no
        /// reset or rights check.
        /// </summary>
        public List<Finance.Types.OpportunityDTO> GetOpportunities(string account)
        {
            return OpportunityHelper.GetOpportunities(account);
        }

        public CustomerBrowseDTO FetchCustomerFromOpportunity(Finance.Types.OpportunityDTO opportunity)
        {
            return OpportunityHelper.GetCustomer(opportunity);
        }

        public List<CodeAndNameDTO> GetTeams()
        {
            return OpportunityHelper.GetTeams();
        }

        public Finance.Types.OpportunityDTO GetOpportunity(int id)
        {
            return OpportunityHelper.GetOpportunity(id);
        }


        /// <summary>
        /// Document-number fetches are routed to the base class's quotation lookup instead of the
        /// order lookup.
        /// </summary>
        public override List<Finance.Server.Types.OrderProcessing.Header.OrderDTO> GetMainEntityByDocumentNumbers(OrderDataServiceArgs orderDataServiceArgs)
        {
            return GetQuotationsByDocumentNumbers(orderDataServiceArgs);
        }
    }
}
