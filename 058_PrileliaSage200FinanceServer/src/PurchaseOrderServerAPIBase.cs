/*
 * Drives saving, price calculation, confirmation lookups and printing of Sage purchase orders from
 * batch DTOs whose children are orders, each with child line DTOs and attached Sage objects. A
 * call to Save, CalculatePrices or SaveAndGeneratorPO runs the validator group through
 * InternalValidate, then works on the Sage POPOrderReturn objects held in each DTO's SageObject.
 * Saving posts lines, then the order, inside one transaction. Afterwards CleanUp disposes the Sage
 * objects and locks. CalculatePrices confirms a working order only to read back Sage's prices and
 * always discards it. Subclasses supply the progress text and the lookup by external id.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;
using Prilelia.API.Common;
using Prilelia.API.Common.Validation;
using Prilelia.DTO.Base;
using Prilelia.DTO.Base.Core;
using Prilelia.DTO.Base.Enums;
using Prilelia.Sage200.Finance.Server.OrderProcessing;
using Prilelia.Sage200.Finance.Server.POP;
using Prilelia.Sage200.Finance.Server.PurchaseLedger;
using Prilelia.Sage200.Finance.Server.Stock;
using Prilelia.Sage200.Finance.Server.Types;
using Prilelia.Sage200.Finance.Server.Types.OrderProcessing;
using Prilelia.Sage200.Finance.Server.Types.OrderProcessing.Detail;
using Prilelia.Sage200.Finance.Server.Types.OrderProcessing.Header;
using Prilelia.Sage200.Finance.Server.Types.PurchaseOrder;
using Prilelia.Sage200.Finance.Server.Types.PurchaseOrder.Detail;
using Prilelia.Sage200.Finance.Server.Types.PurchaseOrder.Header;
using Prilelia.Sage200.Finance.Server.Types.Stock;
using Prilelia.Sage200.Finance.Server.Validation.POP.Group;
using Prilelia.Sage200.Finance.Types.Browse;
using Prilelia.Sage200.Finance.Types.PurchaseOrder;
using Prilelia.Sage200.Server.Core;
using Prilelia.Sage200.Server.Types;
using Prilelia.Sage200.Types;
using static Sage.Accounting.Application;
using Sage.Accounting.Common;
using Sage.Accounting.Exceptions;
using Sage.Accounting.Exceptions.Common;
using Sage.Accounting.Exceptions.Financials;
using Sage.Accounting.OrderProcessing;
using Sage.Accounting.POP;
using Sage.Accounting.Reporting;
using Sage.ObjectStore;

namespace Prilelia.Sage200.Finance.Server {
    public abstract class PurchaseOrderServerAPIBase : OrderServerAPI, IPurchaseOrderAPI {
        private readonly ISupplierDAO _supplierDAO;
        protected readonly IPurchaseOrderSDAO PurchaseOrderSDAO;
        private readonly PurchaseOrderValidatorGroupBase _purchaseOrderValidatorGroup;
        private readonly IDTOValidator _deleteLineValidator;
        private IPrintingService _printingService;

        /// <summary>
        /// Supplier DAO, purchase order DAO and validator group are required; the delete-line
        /// validator and printing service may be null, and the methods using them handle that.
        /// </summary>
        protected PurchaseOrderServerAPIBase(IAPIServiceAggregate apiServiceAggregate, ISupplierDAO supplierDAO, IPurchaseOrderSDAO purchaseOrderSDAO, IStockSDAO stockSDAO, PurchaseOrderValidatorGroupBase purchaseOrderValidatorGroup, IDTOValidator deleteLineValidator, ITaxCodesAndTypesSDAO taxCodesAndTypesSDAO, IPrintingService printingService)
            : base(apiServiceAggregate, stockSDAO, taxCodesAndTypesSDAO) {
            _supplierDAO = supplierDAO ?? throw new ArgumentNullException("supplierDAO");
            PurchaseOrderSDAO = purchaseOrderSDAO ?? throw new ArgumentNullException("purchaseOrderSDAO");
            _purchaseOrderValidatorGroup = purchaseOrderValidatorGroup ?? throw new ArgumentNullException("purchaseOrderValidatorGroup");
            _deleteLineValidator = deleteLineValidator;
            _printingService = printingService;
        }

        /// <summary>
        /// Used as the prefix of the info log lines written on save and on hold; subclasses can
        /// override it for other order kinds.
        /// </summary>
        protected virtual string OrderTypeDesc {
            get { return "Purchase Order"; }
        }

        /// <summary>
        /// Returns the DAO method itself as a delegate, so the landed cost types are only read when
        /// the caller invokes it, not here.
        /// </summary>
        public Func<List<CodeAndNameDTO>> GetLandedCostTypes() {
            RegisterInstancesAndReset();

            return PurchaseOrderSDAO.GetLandedCostTypes;
        }

        public override MainBusinessDTO InternalSave(MainBusinessDTO batchDTO) {
            var purchaseOrderBaseDTOBase = (POBaseDTOBase) batchDTO;
            // Any validation error returns the batch untouched, with errors on it, before a
            // transaction is opened or any Sage object is posted.
            if (InternalValidate(purchaseOrderBaseDTOBase, ValidationMode.Save).ErrorList.Count != 0)
                return batchDTO;

            using (var transaction = new PersistentObjectTransaction()) {
                var totalOrders = purchaseOrderBaseDTOBase.Children.Count;
                // count starts at 1, so the first order's log text reads "(1/N)". The ignored
                // check comes after the increment, so skipped orders still take a number.
                var count = 1;

                foreach (PurchaseOrderDTOBase purchaseOrderDto in purchaseOrderBaseDTOBase.Children) {
                    var popOrder = (POPOrderReturn) purchaseOrderDto.SageObject;
                    var message = string.Format("Saving purchase order for an account {0} ({1}/{2})", purchaseOrderDto.Account, count, totalOrders);
                    count++;

                    if (purchaseOrderDto.IsIgnored)
                        continue;

                    try {
                        // A handler can veto the save. Every order's Sage object is then discarded
                        // and its lock released, and the method returns before Commit is reached.
                        if (!RaiseSaveStartEvent(CurrentModule, purchaseOrderDto)) {
                            CleanUp(purchaseOrderBaseDTOBase.Children, true, true);
                            return batchDTO;
                        }

                        EventPublisher.Publish(new ShowProgressEvent(GetProgressMessage(purchaseOrderDto, count, totalOrders)));
                        InternalSavePurchaseItem(popOrder, purchaseOrderDto, message);
                    }
                    catch (Ex20355Exception) {
                        purchaseOrderDto.IsOrderOnHold = true;
                    }

                    purchaseOrderDto.DocumentNo = popOrder.DocumentNo;
                    // Each saved line takes back the net and tax Sage worked out, for the sheet.
                    foreach (PurchaseOrderDetailDTO lineDTO in purchaseOrderDto.Children) {
                        if (lineDTO.SageObject is POPOrderReturnLine line) {
                            lineDTO.LineNet = line.LineTotalValue;
                            lineDTO.LineTaxValue = line.LineTaxValue;
                        }
                    }

                    // Reordering is skipped only for an order whose status changed to on hold,
                    // because InternalSavePurchaseItem updated that order without posting its
                    // lines.
                    if (!(purchaseOrderDto.IsStatusChanged && purchaseOrderDto.IsOrderOnHold.Value)) {
                        var lineSequenceChanged = false;

                        foreach (PurchaseOrderDetailDTO lineDTO in purchaseOrderDto.Children) {
                            if (!lineDTO.IsDeleted) {
                                var sageIndex = popOrder.Lines.IndexOf(lineDTO.SageObject);
                                if (sageIndex >= 0) {
                                    // LineSequenceNumber is 1-based. A line at Sage index 0 with
                                    // sequence 3 gives 3 - 1 = 2, so Move(0, 2) runs. A sequence
                                    // of null, zero or one already matching its index leaves the
                                    // line where it is.
                                    if (lineDTO.LineSequenceNumber.HasValue && lineDTO.LineSequenceNumber.Value > 0 && lineDTO.LineSequenceNumber.Value - 1 != sageIndex) {
                                        popOrder.Lines.Move(sageIndex, lineDTO.LineSequenceNumber.Value - 1);
                                        lineSequenceChanged = true;
                                    }
                                }
                            }
                        }

                        // The order is posted a second time only when at least one line moved, so
                        // that the new order of lines is stored.
                        if (lineSequenceChanged)
                            popOrder.Post();
                    }

                    RaiseSaveEndEvent(CurrentModule, purchaseOrderDto);
                }

                // All orders in the batch commit together; an exception escaping the loop leaves
                // the transaction without Commit.
                transaction.Commit();
            }

            // Sage objects are disposed and locks released, but cancelOrder is false, so the
            // posted orders are not discarded.
            CleanUp(purchaseOrderBaseDTOBase.Children, false, true);


            return batchDTO;
        }

        protected abstract string GetProgressMessage(PurchaseOrderDTOBase dto, int currentRecord, int totalOrders);

        /// <summary>
        /// Posts the lines first, then unlocks the child objects and posts the header. A credit
        /// limit exception marks the DTO on hold instead of failing the batch.
        /// </summary>
        protected virtual void InternalSavePurchaseItem(POPOrderReturn popOrder, PurchaseOrderDTOBase purchaseOrderDto, string message) {
            try {
                // An existing order whose status changed to on hold is only updated, with no line
                // posts, and IsSaved stays unset for it.
                if (purchaseOrderDto.IsStatusChanged && purchaseOrderDto.IsOrderOnHold.Value && !popOrder.IsNew) {
                    popOrder.Update();
                    BusinessAPI.Logger.Info(LogMessage(OrderTypeDesc + " : " + popOrder.DocumentNo + " for account : " + popOrder.Supplier.Reference + " put on hold."));
                    return;
                }

                SaveLines(popOrder, message, purchaseOrderDto);
                popOrder.UnlockChildren();

                popOrder.Post();
                purchaseOrderDto.IsSaved = true;
                BusinessAPI.Logger.Info(LogMessage(OrderTypeDesc + " : " + popOrder.DocumentNo + " for account : " + popOrder.Supplier.Reference + " created."));
            }
            catch (CustomerHasExceededCreditLimitException) {
                purchaseOrderDto.IsOrderOnHold = true;
            }
        }

        /// <summary>
        /// Posts each Sage line by its concrete type and marks the matching line DTOs saved.
        /// Matching uses LineNumber against the running count after its increment, so the first
        /// Sage line marks DTOs with LineNumber 1.
        /// </summary>
        private void SaveLines(POPOrderReturn popOrder, string headerMessage, PurchaseOrderDTOBase purchaseOrderDto) {
            var popSetting = popOrder.POPLedger.Setting;
            var count = 0;
            var totalLinesCount = popOrder.Lines.Count;

            foreach (POPOrderReturnLine popOrderLine in popOrder.Lines) {
                EventPublisher.Publish(new ShowProgressEvent(string.Format("{0}. Saving line {1}/{2}", headerMessage, count, totalLinesCount)));
                count++;
                // Standard and free text lines receive the ledger setting for recording cancelled
                // order lines. Line types other than the four listed are not posted here.
                switch (popOrderLine.LineType) {
                    case LineTypeEnum.EnumLineTypeStandard:
                        ((POPStandardItemLine) popOrderLine).Post(popSetting.RecordCancelledOrdLines);
                        break;
                    case LineTypeEnum.EnumLineTypeCharge:
                        ((POPAdditionalChargeLine) popOrderLine).Post();
                        break;
                    case LineTypeEnum.EnumLineTypeFreeText:
                        ((POPFreeTextLine) popOrderLine).Post(popSetting.RecordCancelledOrdLines);
                        break;
                    case LineTypeEnum.EnumLineTypeComment:
                        ((POPCommentLine) popOrderLine).Post();
                        break;
                }

                foreach (PurchaseOrderDetailDTO detailDto in purchaseOrderDto.Children) {
                    if (detailDto.LineNumber == count)
                        detailDto.IsSaved = true;
                }
            }
        }

        /// <summary>
        /// Frees the Sage state held by each order DTO. With cancelOrder set, allowable warnings
        /// are cleared and the order is discarded. The Sage object is then disposed and nulled, and
        /// with disposeLock set the active lock is disposed.
        /// </summary>
        public void CleanUp(IList purchaseOrders, bool cancelOrder, bool disposeLock) {
            foreach (PurchaseOrderDTOBase purchaseOrderDTOBase in purchaseOrders) {
                // Exceptions are swallowed per step and per order, so one failing order still lets
                // the lock release and the remaining orders be cleaned up.
                try {
                    if (cancelOrder && purchaseOrderDTOBase.SageObject != null) {
                        AllowableWarnings.DeleteAll(purchaseOrderDTOBase.SageObject);


                        // Only standard item lines had allowable warnings removed, matching the
                        // lines that can carry them.
                        foreach (PurchaseOrderDetailDTO detail in purchaseOrderDTOBase.Children) {
                            if (detail.SageObject != null && detail.SageObject is POPStandardItemLine)
                                AllowableWarnings.DeleteAll(detail.SageObject);
                        }

                        var order = (POPOrderReturn) purchaseOrderDTOBase.SageObject;
                        order.Discard(true);
                    }

                    if (purchaseOrderDTOBase.SageObject != null) {
                        ((IDisposable) purchaseOrderDTOBase.SageObject).Dispose();
                        purchaseOrderDTOBase.SageObject = null;
                    }
                }
                catch (Exception) {
                }
                try {
                    if (disposeLock && purchaseOrderDTOBase.SageActiveLock != null)
                        ((IDisposable) purchaseOrderDTOBase.SageActiveLock).Dispose();
                }
                catch (Exception) {
                }
            }
        }

        protected override MainBusinessDTO InternalValidate(MainBusinessDTO batchDTO, ValidationMode validationMode) {
            // The same validator group instance serves every mode, so its mode is set before each
            // run.
            _purchaseOrderValidatorGroup.ValidationMode = validationMode;

            // If a validation start handler cancels, the batch is returned without running the
            // validators.
            if (!RaiseValidationStartEvent(CurrentModule, batchDTO))
                return batchDTO;

            _purchaseOrderValidatorGroup.Validate(batchDTO);

            RaiseValidationEndEvent(CurrentModule, batchDTO);
            return batchDTO;
        }

        public abstract OrderDTO GetPurchaseOrderByExternalId(string fieldName, string value);

        public override bool SaveAndGeneratorPO(IMainBusinessObject batchDTO) {
            // Returns true whether or not Save reported errors; only a saved order whose
            // DocumentNo cannot be found in POPOrders makes this throw.
            if (!Save((MainBusinessDTO) batchDTO).HasErrorsOrCancelledWarnings) {
                foreach (PurchaseOrderDTO purchaseOrderDTO in ((PurchaseOrderBaseDTO) batchDTO).PurchaseOrderList) {
                    var orders = new POPOrders();
                    orders.Query.Filters.Add(new Filter("DocumentNo", purchaseOrderDTO.DocumentNo));
                    orders.Find();

                    if (orders.First == null)
                        throw new Exception("Invalid order number:" + purchaseOrderDTO.DocumentNo);
                }
            }

            return true;
        }

        /// <summary>
        /// Picks the order object to price in this order: the one already attached to the DTO, then
        /// one loaded by DocumentNo, and otherwise a new empty order.
        /// </summary>
        public virtual POPOrderReturn GetSageObjectForCalculatePrices(OrderDTO dto) {
            if (dto.SageObject != null) {
                return (POPOrderReturn) dto.SageObject;
            }

            if (dto.DocumentNo != null) {
                return PurchaseOrderSDAO.FindPOPOrder(dto.DocumentNo);
            }

            return new POPOrderReturn();
        }

        public virtual void ConfirmForCalculatePrices(POPOrderReturn purchaseOrder) {
            // Each on-hold exception adds that exception type to the order's allowable warnings,
            // then retries Confirm. The loop ends on success or on any other exception, which is
            // ignored.
            while (true) {
                try {
                    purchaseOrder.Confirm();
                }
                catch (Ex20355Exception) {
                    AllowableWarnings.Add(purchaseOrder, typeof (Ex20355Exception));
                    //order on hold
                    continue;
                }
                catch (Exception) {
                }

                break;
            }
        }

        /// <summary>
        /// Attaches each line's Sage object to its order, confirms the order and copies Sage's
        /// computed values back to the line DTOs. A null order stops processing of the remaining
        /// orders too.
        /// </summary>
        protected POBaseDTOBase PopulateValues(POBaseDTOBase batchDTO) {
            foreach (PurchaseOrderDTOBase purchaseOrderDTOBase in batchDTO.Children) {
                var purchaseOrder = GetSageObjectForCalculatePrices(purchaseOrderDTOBase);
                if (purchaseOrder == null)
                    return batchDTO;

                foreach (PurchaseOrderDetailDTO poDetailDTO in purchaseOrderDTOBase.Children) {
                    var detail = (POPOrderReturnLine) poDetailDTO.SageObject;
                    purchaseOrder.Lines.Add(detail);
                }

                ConfirmForCalculatePrices(purchaseOrder);

                foreach (PurchaseOrderDetailDTO poDetailDTO in purchaseOrderDTOBase.Children) {
                    var detail = (POPOrderReturnLine) poDetailDTO.SageObject;

                    poDetailDTO.UnitPrice = detail.UnitBuyingPrice;
                    poDetailDTO.LineNet = detail.LineTotalValue;
                    poDetailDTO.LineTaxValue = detail.LineTaxValue;
                    // Gross is net plus tax, for example 100.00 + 20.00 = 120.00.
                    poDetailDTO.LineGross = detail.LineTotalValue + detail.LineTaxValue;
                    // A discount the user typed as a percentage, such as "10%", is kept as text;
                    // otherwise it is replaced by Sage's unit discount value.
                    poDetailDTO.UnitDiscount = !string.IsNullOrWhiteSpace(poDetailDTO.UnitDiscount) && poDetailDTO.UnitDiscount.EndsWith("%") ? poDetailDTO.UnitDiscount: detail.UnitDiscountValue.ToString();
                    poDetailDTO.SellingPriceUnit = detail.PricingUnitDescription;
                }
            }

            return batchDTO;
        }

        public override MainBusinessDTO CalculatePrices(MainBusinessDTO batchDTO) {
            try {
                RegisterInstancesAndReset();
                var purchaseOrderBaseDTOBase = (POBaseDTOBase) batchDTO;

                foreach (PurchaseOrderDTOBase purchaseOrderDTOBase in purchaseOrderBaseDTOBase.Children)
                    purchaseOrderDTOBase.DeleteNonExistingLine = false;

                if (InternalValidate(purchaseOrderBaseDTOBase, ValidationMode.Calculate).ErrorList.Count == 0)
                    purchaseOrderBaseDTOBase = PopulateValues(purchaseOrderBaseDTOBase);

                // Messages are mapped even when validation failed, so the caller receives the
                // validation errors.
                MapMessagesInBatch(purchaseOrderBaseDTOBase);
                return purchaseOrderBaseDTOBase;
            }
            finally {
                // Runs on both success and exception and always cancels, so orders built or loaded
                // only for pricing are discarded rather than kept.
                CleanUp(batchDTO.Children, true, true);
            }
        }

        public override OrderDTO DeleteOrderItems(OrderDTO dto) {
            RegisterInstancesAndReset();

            // Deleting lines needs amend rights in Sage; without them an access exception is
            // thrown before validation.
            if (!ModuleAccessCheck.CanAmend())
                throw new Sage200AccessException("You cannot delete purchase order items.  You need access to the amend purchase order feature in Sage");

            // Only validates, when a delete-line validator was given; this method removes no line itself.
            _deleteLineValidator?.Validate(dto);

            return dto;
        }

        public override List<StockBrowseDTO> GetAdditionalCharges() {
            RegisterInstancesAndReset();

            // Every Sage additional charge becomes a browse entry holding only its code and name.
            return new POPAdditionalCharges().Cast<POPAdditionalCharge>()
                .Select(c => new StockBrowseDTO(c.Code, c.Name)).ToList();
        }

        public override AnalysisCodeDto GetAnalysisCodes(int analysisCodeIndex) {
            RegisterInstancesAndReset();

            return PurchaseOrderSDAO.GetAnalysisCodes(analysisCodeIndex);
        }

        public override List<CodeAndNameDTO> GetConfirmations() {
            RegisterInstancesAndReset();

            // Builds one entry per confirmation intent value; the three known codes get display
            // names, and any other code keeps the name produced by the helper.
            List<CodeAndNameDTO> confirmations = PurchaseOrderSDAO.CreateCodeAndNameListFromEnum<POPConfirmationIntentEnum>(String.Empty, String.Empty);

            foreach (CodeAndNameDTO confirmation in confirmations) {
                switch (confirmation.Code) {
                    case "ConfirmOnReceipt":
                        confirmation.Name = "Confirm with Goods Received";
                        break;
                    case "Confirm":
                        confirmation.Name = "Confirm as Service/Free Text";
                        break;
                    case "NoConfirmation":
                        confirmation.Name = "Confirmation Not Required";
                        break;
                }
            }

            return confirmations;
        }

        public List<SupplierBrowseDTO> GetAccounts() {
            RegisterInstancesAndReset();

            return _supplierDAO.GetSuppliers(false);
        }


        public override List<DeliveryAddressDTO> GetAccountAddresses(string name) {
            // No delivery addresses are offered for purchase accounts here; callers receive null,
            // not an empty list.
            return null;
        }

        public virtual List<POPPrintOrderItem> GetPrintPOPOrder(List<string> documentNos) {
            // Loads the print items in the order given and throws on the first document number
            // that cannot be found, so no partial list is returned.
            if (!ModuleAccessCheck.CanEnquire())
                throw new Sage200AccessException("You cannot view Purchase returns..");

            var popOrders = new List<POPPrintOrderItem>();
            foreach (string documentNo in documentNos) {
                var popOrder = PurchaseOrderSDAO.FindPrintPOPOrder(documentNo);
                if (popOrder == null)
                    throw new Exception("Invalid order number:" + documentNo);

                popOrders.Add(popOrder);
            }

            return popOrders;
        }

        public virtual bool PrintOrders(List<string> documentNos, string useLayout) {

            // A configured printing service takes over all printing; the Sage report path below
            // runs only when none was given.
            if (_printingService != null) {
                var printObject = new CommonPrintObject() {
                    DocumentNos = documentNos, Layout = useLayout
                };

                return _printingService.PrintReport(CurrentModule, printObject);
            }

            var result = false;
            var popOrders = GetPrintPOPOrder(documentNos);

            try {
                if (popOrders.Count > 0) {
                    // The report criteria select the orders by primary key, with one key per
                    // loaded item, and the report prints to the layout file named by useLayout.
                    var report = Sage.Accounting.Application.ReportingService.CreateReport();

                    var layoutCriteria = new Criteria();
                    var singleLayoutCriteria = layoutCriteria.Add();
                    singleLayoutCriteria.Name = "Key_POPOrderReturns_POPOrderReturnID";
                    List<object> keyValues = new List<object>();
                    foreach (POPPrintOrderItem item in popOrders)
                        keyValues.Add(item.PrimaryKey);
                    singleLayoutCriteria.Values = keyValues.ToArray();

                    report.FileName = useLayout;
                    report.OutputMode = OutputModeEnum.Print;
                    report.Criteria = layoutCriteria;
                    report.Run();
                }

                // result becomes true once no exception was raised, including when the list was
                // empty and no report ran.
                result = true;
            }
            finally {
                // Each loaded print item is disposed and its slot cleared, even when creating or
                // running the report throws.
                if (popOrders != null) {
                    for (int i = 0; i <= popOrders.Count - 1; i++) {
                        popOrders[i].Dispose();
                        popOrders[i] = null;
                    }
                }
            }

            return result;
        }

        /// <summary>
        /// The false flag is passed as the second argument of the data service arguments, next to
        /// the document numbers to fetch.
        /// </summary>
        public override List<OrderDTO> GetOrdersByDocumentNumbers(List<string> documentNos) {
            return
                GetMainEntityByDocumentNumbers(new PurchaseOrderDataServiceArgs(documentNos,
                    false));
        }
    }
}
