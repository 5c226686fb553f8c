/*
 * Reads Sage purchase orders and returns, turns them into the program's order DTOs, and builds
 * filtered Sage queries over purchase orders. A single-order read finds a POPOrderReturn by
 * document number and fills the header through PopulateOrder; PopulatePurchaseOrder adds the
 * delivery address and supplier details. Each line then goes through PopulateOrderLine, whose
 * switch on line type calls the nominal, discount, tax and analysis-code helpers. Batch reads run
 * GetOrders over the requested codes, stop on cancellation, and publish a DownloadArgument for
 * each header and, unless header-only, for each line. OrdersByFieldsAsObjects instead streams
 * chosen view columns into object rows in batches, and the Sage objects read are either attached
 * to the DTOs or disposed once mapping ends.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Prilelia.API.Types;
using Prilelia.Sage200.Finance.Server.OrderProcessing;
using Prilelia.Sage200.Finance.Server.Stock;
using Prilelia.Sage200.Finance.Server.Types;
using Prilelia.Sage200.Finance.Server.Types.OrderProcessing;
using Prilelia.Sage200.Finance.Server.Types.OrderProcessing.Detail;
using Prilelia.Sage200.Finance.Server.Types.OrderProcessing.Header;
using Prilelia.Sage200.Finance.Server.Types.PurchaseOrder;
using Prilelia.Sage200.Finance.Server.Types.PurchaseOrder.Detail;
using Prilelia.Sage200.Finance.Server.Types.PurchaseOrder.Header;
using Prilelia.Sage200.Finance.Types.Browse;
using Prilelia.Sage200.Server.Types.Interfaces;
using Prilelia.Sage200.Types.DAO;
using Prilelia.DTO.Base;
using Prilelia.DTO.Base.Core;
using Prilelia.DTO.Base.Interfaces;
using Prilelia.DTO.Base.Models;
using Sage.Accounting.Common;
using Sage.Accounting.OrderProcessing;
using Sage.Accounting.POP;
using Sage.Accounting.POP.Views;
using Sage.Accounting.Stock;
using Sage.MMS.View.Data.NominalLedger;
using Sage.MMS.View.Data.POP;
using Sage.ObjectStore;
using FilterOperator = Sage.Common.Data.FilterOperator;
using InOperator = Sage.Common.Expressions.InOperator;

namespace Prilelia.Sage200.Finance.Server.POP
{
    /// <summary>
    ///     Gives access to the Purchase Orders
    /// </summary>
    public class PurchaseOrderSDAO : OrderSDAO, IPurchaseOrderSDAO
    {
        /// <summary>
        /// Lookup that GetPurchaseOrderDetailsByExternalID uses to resolve an order from an
        /// external id field and value; nothing else in this class reads it.
        /// </summary>
        private IItemByExternalId<POPOrderReturn> _purchaseOrderByExternalId;

        #region Constructors

        /// <summary>
        /// Passes the aggregate and stock access to the base class and stores the external-id
        /// lookup after checking it with Ensure.IsNotNull.
        /// </summary>
        public PurchaseOrderSDAO(IDAOServiceAggregate daoServiceAggregate, IStockSDAO stockSDAO, IItemByExternalId<POPOrderReturn> purchaseOrderByExternalId) : base(daoServiceAggregate, stockSDAO)
        {
            Ensure.IsNotNull(nameof(purchaseOrderByExternalId), purchaseOrderByExternalId);
            _purchaseOrderByExternalId = purchaseOrderByExternalId;
        }

        #endregion

        /// <summary>
        /// Supplies the base class with the full type name of POPOrderReturn as the entity class
        /// this access object handles.
        /// </summary>
        protected override string GetEntityClassName => typeof(POPOrderReturn).FullName;


        #region Browse Purchase Orders

        /// <summary>
        ///     Gets all order data in model format given a list of Ids
        /// </summary>
        /// <param name="dataArgs">Browse arguments holding the list of Ids</param>
        /// <returns></returns>
        public virtual List<OrderDTO> GetPurchaseOrders(BrowseGetDataArgs dataArgs)
        {
            // Uses the full PurchaseOrderDTO and PurchaseOrderDetailDTO types, with
            // FindPurchaseOrder as the lookup that turns each requested code into a Sage order.
            return GetOrders<PurchaseOrderDTO, PurchaseOrderDetailDTO>(dataArgs, FindPurchaseOrder);
        }

        #endregion

        #region Populate Methods

        /// <summary>
        ///     Gets all of the PO data given a document id
        /// </summary>
        /// <param name="documentNo">Purchase Order No</param>
        /// <param name="preserveSageObj">Set to true to preserve populated Sage Object</param>
        /// <param name="headerOnly">Set to true to return header only</param>
        /// <returns></returns>
        protected internal PurchaseOrderDTO GetPurchaseOrder(string documentNo, bool preserveSageObj, bool headerOnly)
        {
            // A document number with no match comes back as null, which the check below turns into
            // an exception that carries the number.
            var popOrder = FindPurchaseOrder(documentNo);
            {
                if (popOrder == null)
                    throw new Exception("Invalid document number:" + documentNo);
                // Uses PopulatePurchaseOrder rather than GetOrder, so the header also gets the
                // delivery address, warehouse and supplier city and country. Lines go into
                // PurchaseOrderDetailList instead of Children, and no DownloadArgument is
                // published on this path.
                var purchaseOrder = PopulatePurchaseOrder(popOrder, null);
                if (!headerOnly)
                {
                    foreach (POPOrderReturnLine orderLine in popOrder.Lines)
                        purchaseOrder.PurchaseOrderDetailList.Add(PopulateOrderLine(purchaseOrder, orderLine, null));
                }

                // With preserveSageObj the Sage order stays attached to the DTO and is not
                // disposed here. Otherwise it is disposed after the lines have been read from it.
                if (preserveSageObj)
                    purchaseOrder.SageObject = popOrder;
                else popOrder.Dispose();

                return purchaseOrder;
            }
        }

        /// <summary>
        /// Explicit interface member that forwards to the protected internal method, so interface
        /// callers and subclasses share one implementation.
        /// </summary>
        PurchaseOrderDTO IPurchaseOrderSDAO.GetPurchaseOrder(string documentNo, bool preserveSageObj, bool headerOnly)
        {
            return GetPurchaseOrder(documentNo, preserveSageObj, headerOnly);
        }

        /// <summary>
        ///     Gets the base element of a po record
        /// </summary>
        /// <typeparam name="TOrder">Purchase Order object</typeparam>
        /// <typeparam name="TDetail">Purchase Order Detail object</typeparam>
        /// <param name="popOrder">Sage Purchase Order object</param>
        /// <param name="preserveSageObj">Set to true to keep the sage purchase order</param>
        /// <param name="headerOnly">Set to true to retrieve only the header</param>
        /// <returns></returns>
        protected PurchaseOrderDTOBase GetOrder<TOrder, TDetail>(POPOrderReturn popOrder, bool preserveSageObj, bool headerOnly)
            where TOrder : PurchaseOrderDTOBase, new()
            where TDetail : PurchaseOrderDetailDTO, new()
        {
            // Returns null for a missing order. GetOrders turns that null into an exception that
            // names the document number.
            if (popOrder == null) return null;

            // Only the shared header fields from PopulateOrder are filled here, even when TOrder
            // is the full PurchaseOrderDTO; no delivery address or supplier address is copied on
            // this path.
            var purchaseOrder = PopulateOrder(popOrder, new TOrder());
            // Publishes the Sage order together with its DTO before any line is read. Subscribers
            // therefore see the header before its lines.
            EventPublisher.Publish(new DownloadArgument(ModuleTypeEnum.PurchaseOrders, popOrder, purchaseOrder));
            if (!headerOnly)
            {
                foreach (POPOrderReturnLine orderLine in popOrder.Lines)
                {
                    // Each line is mapped before it is added to Children. PopulateOrderLine reads
                    // Children.Count for the line number, so this order of steps gives numbers 1,
                    // 2, 3 in turn.
                    var purchaseOrderDetail = PopulateOrderLine(purchaseOrder, orderLine, new TDetail());
                    purchaseOrder.Children.AddChild(purchaseOrderDetail);
                    EventPublisher.Publish(new DownloadArgument(ModuleTypeEnum.PurchaseOrders, orderLine, purchaseOrderDetail));
                    // Each line is either attached to its DTO or disposed straight after mapping.
                    // The parent order is handled only after the loop, because the lines come from
                    // its Lines collection.
                    if (preserveSageObj)
                        purchaseOrderDetail.SageObject = orderLine;
                    else orderLine.Dispose();
                }
            }

            if (preserveSageObj)
                purchaseOrder.SageObject = popOrder;
            else popOrder.Dispose();

            return purchaseOrder;
        }

        /// <summary>
        ///     Gets a list of order objects in model format given a list of Ids
        /// </summary>
        /// <param name="dataArgs">Browse arguments holding the list of Ids</param>
        /// <param name="getPurchaseOrderFunc">Method of getting a sage purchase order</param>
        /// <returns></returns>
        protected virtual List<OrderDTO> GetOrders<TOrder, TDetail>(BrowseGetDataArgs dataArgs, Func<string, POPOrderReturn> getPurchaseOrderFunc)
            where TOrder : PurchaseOrderDTOBase, new()
            where TDetail : PurchaseOrderDetailDTO, new()
        {
            var orders = new List<OrderDTO>();
            // Direct cast: dataArgs must be an OrderDataServiceArgs, or an InvalidCastException is
            // thrown before any order is read. It is needed only for HeaderOnly.
            OrderDataServiceArgs args = (OrderDataServiceArgs)dataArgs;

            foreach (var docNo in dataArgs.GetTheseCodes)
            {
                // A code that is not a string becomes null here and is passed to the lookup as it
                // stands.
                var documentNo = docNo as string;
                // Cancellation is checked before each lookup. Orders already read are still
                // returned, with WasCancelled set so the caller can tell the list is partial.
                if (dataArgs.Token.IsCancellationRequested)
                {
                    dataArgs.WasCancelled = true;
                    break;
                }
                // Sage objects are never preserved in batch reads, so each order and line is
                // disposed once its DTO is built.
                var order = GetOrder<TOrder, TDetail>(getPurchaseOrderFunc(documentNo), false, args.HeaderOnly);
                if (order == null) throw new Exception("Error reading order number in list " + documentNo);
                orders.Add(order);
            }
            return orders;
        }

        /// <summary>
        ///     Populates a new base PurchaseOrder DTO using a bit Sage Purchase Order object
        /// </summary>
        /// <param name="popOrder">Sage Purchase Order object</param>
        /// <param name="purchaseOrder">PurchaseOrderDTOBase object</param>
        /// <returns>New purchase order base</returns>
        protected internal virtual PurchaseOrderDTO PopulatePurchaseOrder(POPOrderReturn popOrder, PurchaseOrderDTO purchaseOrder)
        {
            // A null target gets a fresh PurchaseOrderDTO, which lets callers fill either a new
            // DTO or one they already hold.
            if (purchaseOrder == null)
                purchaseOrder = new PurchaseOrderDTO();

            PopulateOrder(popOrder, purchaseOrder);
            PopulateDeliveryAddress(popOrder, purchaseOrder);
            var specialRequestedDateTime = DateTime.MinValue;
            // Reassigns the header's requested delivery date only when the DTO already holds a
            // value other than DateTime.MinValue. A DTO left null by PopulateOrder stays null.
            if (purchaseOrder.RequestDeliveryDate != null && purchaseOrder.RequestDeliveryDate.Value != specialRequestedDateTime)
                purchaseOrder.RequestDeliveryDate = popOrder.RequestedDeliveryDate;
            // City and Country come from the supplier's main address, not from the delivery
            // address copied just above.
            purchaseOrder.SupplyFrom = popOrder.Warehouse.Name;
            purchaseOrder.City = popOrder.Supplier.MainAddress.City;
            purchaseOrder.Country = popOrder.Supplier.MainAddress.Country;
            return purchaseOrder;
        }

        /// <summary>
        ///     Populates an order line to be stored against the model
        /// </summary>
        /// <param name="popOrderDTO">Model of the purchase order</param>
        /// <param name="popOrderLine">Purchase order line object</param>
        /// <param name="purchaseOrderLine">Object to populate</param>
        /// <returns>Purchase order detail transformed from the POPOrderReturnLine</returns>
        protected virtual PurchaseOrderDetailDTO PopulateOrderLine(PurchaseOrderDTOBase popOrderDTO, POPOrderReturnLine popOrderLine, PurchaseOrderDetailDTO purchaseOrderLine)
        {
            if (purchaseOrderLine == null)
                purchaseOrderLine = new PurchaseOrderDetailDTO();

            purchaseOrderLine.ItemDescription = popOrderLine.ItemDescription;

            // Each line type is cast to its concrete Sage class so its own fields can be read. A
            // line type outside these four cases gets only the common fields set after the switch.
            switch (popOrderLine.LineType)
            {
                case LineTypeEnum.EnumLineTypeStandard:
                    var popStockLine = (POPStandardItemLine)popOrderLine;
                    purchaseOrderLine.LineType = Prilelia.Sage200.Finance.Server.Types.OrderProcessing.Detail.LineType.ItemLine;
                    purchaseOrderLine.Code = popStockLine.ItemCode;
                    purchaseOrderLine.Warehouse = popStockLine.WarehouseItem.Warehouse.Name;
                    // Quantities are converted to double for the DTO; the prices are copied as
                    // they stand.
                    purchaseOrderLine.LineQuantity = (double)popStockLine.LineQuantity;

                    purchaseOrderLine.ReceiptReturnQuantity = (double)popStockLine.ReceiptReturnQuantity;
                    purchaseOrderLine.UnitPrice = popStockLine.UnitBuyingPrice;
                    purchaseOrderLine.Unit = popStockLine.BuyingUnitDescription;
                    purchaseOrderLine.PartReference = popStockLine.SupplierPartRef;
                    purchaseOrderLine.Name = popStockLine.Item.Name;

                    // DateTime.MinValue counts as unset, so the DTO keeps its current spare date.
                    // The same copy is repeated after the switch for every line type.
                    if (!popStockLine.SpareDate1.Equals(DateTime.MinValue))
                        purchaseOrderLine.SpareDate1 = popStockLine.SpareDate1;
                    if (!popStockLine.SpareDate2.Equals(DateTime.MinValue))
                        purchaseOrderLine.SpareDate2 = popStockLine.SpareDate2;
                    if (!popStockLine.SpareDate3.Equals(DateTime.MinValue))
                        purchaseOrderLine.SpareDate3 = popStockLine.SpareDate3;
                    if (popStockLine.RequestedDeliveryDate != DateTime.MinValue)
                        purchaseOrderLine.RequestDeliveryDate = popStockLine.RequestedDeliveryDate;
                    purchaseOrderLine.NominalAccountDTO.AccountReference = popStockLine.NominalSpecification.Reference;

                    purchaseOrderLine.LineTaxValue = popStockLine.LineTaxValue;
                    purchaseOrderLine.LineNet = popStockLine.LineTotalValue;
                    // Gross is derived rather than read: a net of 100.00 with tax of 20.00 gives
                    // 120.00.
                    purchaseOrderLine.LineGross = popStockLine.LineTotalValue + popStockLine.LineTaxValue;

                    // The standard line's buying unit description goes into both Unit and
                    // SellingPriceUnit.
                    purchaseOrderLine.SellingPriceUnit = popStockLine.BuyingUnitDescription;

                    PopulateNominalSpecification(popStockLine.NominalSpecification, purchaseOrderLine);
                    PopulateUnitPriceDiscount(popStockLine, purchaseOrderLine);
                    PopulateTaxItems(popStockLine, purchaseOrderLine);

                    // Landed cost fields are filled only when the item's product group uses landed
                    // costs; otherwise they keep their defaults.
                    if (popStockLine.Item.ProductGroup.UseLandedCosts)
                    {
                        // Removes every occurrence of "Enum" from the enum member name, so a
                        // member named EnumX is stored as X. GetLandedCostTypes strips names the
                        // same way, so the stored value matches an entry there.
                        purchaseOrderLine.LandedCostType = popStockLine.LandedCostsValueTerms.LandedCostsType.ToString().Replace("Enum", string.Empty);
                        purchaseOrderLine.LandedCostValue = popStockLine.LandedCostsValue;
                    }

                    // Offsets start at 1 and follow the order in which Sage enumerates the dates.
                    // Math.Round uses round-half-to-even by default, so a quantity of 2.5 becomes
                    // 2 and 3.5 becomes 4.
                    var arrayIndex = 1;
                    foreach (RequestedDeliveryDate reqDate in popStockLine.RequestedDeliveryDates)
                    {
                        purchaseOrderLine.MultipleDeliveryDates.Add(new MultipleDatesDTO
                        {
                            DeliveryDate = reqDate.DeliveryDate,
                            Quantity = (int)Math.Round(reqDate.Quantity),
                            ArrayOffset = arrayIndex
                        });
                        arrayIndex++;
                    }

                    break;
                case LineTypeEnum.EnumLineTypeCharge:
                    var popChargeLine = (POPAdditionalChargeLine)popOrderLine;
                    purchaseOrderLine.LineType = Prilelia.Sage200.Finance.Server.Types.OrderProcessing.Detail.LineType.ChargeLine;
                    purchaseOrderLine.Code = popChargeLine.ItemCode;
                    purchaseOrderLine.UnitPrice = popChargeLine.UnitBuyingPrice;
                    // Charge lines carry no warehouse, item name or delivery dates; only the code,
                    // price, quantities, nominal, discount and tax are taken.
                    purchaseOrderLine.LineQuantity = (double)popChargeLine.LineQuantity;

                    purchaseOrderLine.ReceiptReturnQuantity = (double)popChargeLine.ReceiptReturnQuantity;
                    PopulateNominalSpecification(popChargeLine.NominalSpecification, purchaseOrderLine);
                    PopulateUnitPriceDiscount(popChargeLine, purchaseOrderLine);

                    PopulateTaxItems(popChargeLine, purchaseOrderLine);
                    break;

                case LineTypeEnum.EnumLineTypeFreeText:
                    var popFreeTextLine = (POPFreeTextLine)popOrderLine;
                    purchaseOrderLine.LineType = Prilelia.Sage200.Finance.Server.Types.OrderProcessing.Detail.LineType.FreeTextLine;
                    purchaseOrderLine.LineQuantity = (double)popFreeTextLine.LineQuantity;

                    purchaseOrderLine.ReceiptReturnQuantity = (double)popFreeTextLine.ReceiptReturnQuantity;
                    purchaseOrderLine.UnitPrice = popFreeTextLine.UnitBuyingPrice;
                    purchaseOrderLine.SellingPriceUnit = popFreeTextLine.BuyingUnitDescription;
                    if (popFreeTextLine.RequestedDeliveryDate != DateTime.MinValue)
                        purchaseOrderLine.RequestDeliveryDate = popFreeTextLine.RequestedDeliveryDate;
                    PopulateNominalSpecification(popFreeTextLine.NominalSpecification, purchaseOrderLine);
                    // Stores the confirmation intent as its enum member name. Enum.GetName returns
                    // null for a value that is not a defined member.
                    purchaseOrderLine.ConfirmationRequired = Enum.GetName(typeof(POPConfirmationIntentEnum), popFreeTextLine.ConfirmationIntentType);
                    PopulateUnitPriceDiscount(popFreeTextLine, purchaseOrderLine);
                    PopulateTaxItems(popFreeTextLine, purchaseOrderLine);
                    break;
                case LineTypeEnum.EnumLineTypeComment:
                    // Comment lines carry only the supplier-document visibility flag; they get no
                    // price, quantity, nominal or tax.
                    var popCommentLine = (POPCommentLine)popOrderLine;
                    purchaseOrderLine.LineType = Prilelia.Sage200.Finance.Server.Types.OrderProcessing.Detail.LineType.CommentLine;
                    purchaseOrderLine.ShowOnAccountDocs = popCommentLine.ShowOnSupplierDocs;
                    break;
            }

            // One-based position derived from how many lines the header already holds. With two
            // lines in Children, the next line is numbered 3, and the sequence number copies it.
            purchaseOrderLine.LineNumber = popOrderDTO.Children.Count + 1; //child count
            purchaseOrderLine.LineSequenceNumber = purchaseOrderLine.LineNumber;

            PopulateDetailAnlaysisCode(popOrderLine, purchaseOrderLine);

            // Applied to every line type from the base line class. For standard lines this sets
            // the same spare dates a second time.
            if (!popOrderLine.SpareDate1.Equals(DateTime.MinValue))
                purchaseOrderLine.SpareDate1 = popOrderLine.SpareDate1;
            if (!popOrderLine.SpareDate2.Equals(DateTime.MinValue))
                purchaseOrderLine.SpareDate2 = popOrderLine.SpareDate2;
            if (!popOrderLine.SpareDate3.Equals(DateTime.MinValue))
                purchaseOrderLine.SpareDate3 = popOrderLine.SpareDate3;

            purchaseOrderLine.SpareText1 = popOrderLine.SpareText1;
            purchaseOrderLine.SpareText2 = popOrderLine.SpareText2;
            purchaseOrderLine.SpareText3 = popOrderLine.SpareText3;

            purchaseOrderLine.SpareBit1 = popOrderLine.SpareBit1;
            purchaseOrderLine.SpareBit2 = popOrderLine.SpareBit2;
            purchaseOrderLine.SpareBit3 = popOrderLine.SpareBit3;

            purchaseOrderLine.SpareNumber1 = popOrderLine.SpareNumber1;
            purchaseOrderLine.SpareNumber2 = popOrderLine.SpareNumber2;
            purchaseOrderLine.SpareNumber3 = popOrderLine.SpareNumber3;


            return purchaseOrderLine;
        }

        /// <summary>
        ///     Populates tax items for detail lines
        /// </summary>
        /// <param name="popOrderReturnLine"></param>
        /// <param name="purchaseOrderDTO"></param>
        private void PopulateTaxItems(POPOrderReturnLine popOrderReturnLine, PurchaseOrderDetailDTO purchaseOrderDTO)
        {
            // Stores the short code, the name, and the rate followed by a percent sign; a rate of
            // 20 becomes "20%" in its default string form.
            purchaseOrderDTO.TaxCodeShort = popOrderReturnLine.TaxCode.Code;
            purchaseOrderDTO.TaxCode = popOrderReturnLine.TaxCode.Name;
            purchaseOrderDTO.TaxRate = popOrderReturnLine.TaxCode.TaxRate + "%";
        }

        /// <summary>
        ///     Populates the base PO header with essential information
        /// </summary>
        /// <param name="popOrder">Sage Purchase Order object</param>
        /// <param name="purchaseOrderDTO">PurchaseOrderDTOBase object</param>
        /// <returns>the populated PurchaseOrderDTOBase instance</returns>
        private PurchaseOrderDTOBase PopulateOrder(POPOrderReturn popOrder, PurchaseOrderDTOBase purchaseOrderDTO)
        {
            purchaseOrderDTO.DocumentNo = popOrder.DocumentNo;

            purchaseOrderDTO.Account = popOrder.Supplier.Reference;
            // Reduces the status to a "Y" or "N" flag that is "Y" only for the on-hold status.
            purchaseOrderDTO.OnHold = popOrder.DocumentStatus == DocumentStatusEnum.EnumDocumentStatusOnHold ? "Y" : "N";
            purchaseOrderDTO.ExchangeRate = popOrder.ExchangeRate;
            purchaseOrderDTO.Currency = popOrder.Supplier.SupplierAccount.Currency.Symbol;
            purchaseOrderDTO.ShortName = popOrder.Supplier.ShortName;

            purchaseOrderDTO.DocumentDate = popOrder.DocumentDate;
            purchaseOrderDTO.AccountDocumentNo = popOrder.SupplierDocumentNo;
            purchaseOrderDTO.AccountName = popOrder.Supplier.Name;
            // Stores the status enum member name with DOCUMENT_STATUS_REPLACE removed, the
            // constant from the base class.
            purchaseOrderDTO.Status = Enum.GetName(typeof(DocumentStatusEnum), popOrder.DocumentStatus).Replace(DOCUMENT_STATUS_REPLACE, string.Empty);

            // OrderValue and TotalGrossValueIncSett both take the order's total gross value.
            purchaseOrderDTO.OrderValue = popOrder.TotalGrossValue;
            purchaseOrderDTO.TotalNetValue = popOrder.TotalNetValue;
            purchaseOrderDTO.TotalTaxValue = popOrder.TotalTaxValue;
            purchaseOrderDTO.TotalGrossValueIncSett = popOrder.TotalGrossValue;
            purchaseOrderDTO.SubtotalDiscountValue = popOrder.SubtotalDiscountValue;
            purchaseOrderDTO.DocumentDiscountValue = popOrder.DocumentDiscountPercentValue;
            purchaseOrderDTO.SubtotalGoodsValue = popOrder.SubtotalGoodsValue;

            purchaseOrderDTO.DocumentCreatedBy = popOrder.DocumentCreatedBy;
            purchaseOrderDTO.OrderOriginator = popOrder.DocumentOriginatorName;

            // DateTime.MinValue means no requested date, so the DTO's RequestDeliveryDate stays
            // unchanged.
            if (popOrder.RequestedDeliveryDate != DateTime.MinValue)
                purchaseOrderDTO.RequestDeliveryDate = popOrder.RequestedDeliveryDate;

            if (!popOrder.SpareDate1.Equals(DateTime.MinValue))
                purchaseOrderDTO.SpareDate1 = popOrder.SpareDate1;
            if (!popOrder.SpareDate2.Equals(DateTime.MinValue))
                purchaseOrderDTO.SpareDate2 = popOrder.SpareDate2;
            if (!popOrder.SpareDate3.Equals(DateTime.MinValue))
                purchaseOrderDTO.SpareDate3 = popOrder.SpareDate3;

            purchaseOrderDTO.SpareText1 = popOrder.SpareText1;
            purchaseOrderDTO.SpareText2 = popOrder.SpareText2;
            purchaseOrderDTO.SpareText3 = popOrder.SpareText3;

            purchaseOrderDTO.SpareBit1 = popOrder.SpareBit1;
            purchaseOrderDTO.SpareBit2 = popOrder.SpareBit2;
            purchaseOrderDTO.SpareBit3 = popOrder.SpareBit3;

            purchaseOrderDTO.SpareNumber1 = popOrder.SpareNumber1;
            purchaseOrderDTO.SpareNumber2 = popOrder.SpareNumber2;
            purchaseOrderDTO.SpareNumber3 = popOrder.SpareNumber3;


            return purchaseOrderDTO;
        }

        /// <summary>
        ///     Gets the analysis codes for the detail line
        /// </summary>
        /// <param name="popOrder">Sage Purchase Order object</param>
        /// <param name="purchaseOrderDetailDTO">PurchaseOrderDetailDTO object</param>
        /// <returns>the populated PurchaseOrderDetailDTO instance</returns>
        private PurchaseOrderDetailDTO PopulateDetailAnlaysisCode(POPOrderReturnLine popOrder,
            PurchaseOrderDetailDTO purchaseOrderDetailDTO)
        {
            // Copies all twenty line analysis codes one for one into the line's AnalysisCodesDTO.
            purchaseOrderDetailDTO.AnalysisCodesDTO.AnalysisCode1 = popOrder.AnalysisCode1;
            purchaseOrderDetailDTO.AnalysisCodesDTO.AnalysisCode2 = popOrder.AnalysisCode2;
            purchaseOrderDetailDTO.AnalysisCodesDTO.AnalysisCode3 = popOrder.AnalysisCode3;
            purchaseOrderDetailDTO.AnalysisCodesDTO.AnalysisCode4 = popOrder.AnalysisCode4;
            purchaseOrderDetailDTO.AnalysisCodesDTO.AnalysisCode5 = popOrder.AnalysisCode5;
            purchaseOrderDetailDTO.AnalysisCodesDTO.AnalysisCode6 = popOrder.AnalysisCode6;
            purchaseOrderDetailDTO.AnalysisCodesDTO.AnalysisCode7 = popOrder.AnalysisCode7;
            purchaseOrderDetailDTO.AnalysisCodesDTO.AnalysisCode8 = popOrder.AnalysisCode8;
            purchaseOrderDetailDTO.AnalysisCodesDTO.AnalysisCode9 = popOrder.AnalysisCode9;
            purchaseOrderDetailDTO.AnalysisCodesDTO.AnalysisCode10 = popOrder.AnalysisCode10;
            purchaseOrderDetailDTO.AnalysisCodesDTO.AnalysisCode11 = popOrder.AnalysisCode11;
            purchaseOrderDetailDTO.AnalysisCodesDTO.AnalysisCode12 = popOrder.AnalysisCode12;
            purchaseOrderDetailDTO.AnalysisCodesDTO.AnalysisCode13 = popOrder.AnalysisCode13;
            purchaseOrderDetailDTO.AnalysisCodesDTO.AnalysisCode14 = popOrder.AnalysisCode14;
            purchaseOrderDetailDTO.AnalysisCodesDTO.AnalysisCode15 = popOrder.AnalysisCode15;
            purchaseOrderDetailDTO.AnalysisCodesDTO.AnalysisCode16 = popOrder.AnalysisCode16;
            purchaseOrderDetailDTO.AnalysisCodesDTO.AnalysisCode17 = popOrder.AnalysisCode17;
            purchaseOrderDetailDTO.AnalysisCodesDTO.AnalysisCode18 = popOrder.AnalysisCode18;
            purchaseOrderDetailDTO.AnalysisCodesDTO.AnalysisCode19 = popOrder.AnalysisCode19;
            purchaseOrderDetailDTO.AnalysisCodesDTO.AnalysisCode20 = popOrder.AnalysisCode20;
            return purchaseOrderDetailDTO;
        }

        /// <summary>
        ///     Populates the nominal specification ( for detail lines )
        /// </summary>
        /// <param name="nominalSpecification">NominalSpecification object</param>
        /// <param name="purchaseOrderLine">OrderFreeTextDTO object</param>
        private void PopulateNominalSpecification(NominalSpecification nominalSpecification, OrderFreeTextDTO purchaseOrderLine)
        {
            // Builds a nominal account query narrowed by account number, cost centre and
            // department, to find the account name for the line.
            var nominalAccountViews = new NominalAccountViews();
            nominalAccountViews.Query.Filters.Add(new Filter
                                                  {
                                                      Name = "AccountNumber",
                                                      Value = nominalSpecification.Reference
                                                  });
            nominalAccountViews.Query.Filters.Add(new Filter
                                                  {
                                                      Name = "AccountCostCentre",
                                                      Value = nominalSpecification.CostCentre
                                                  });
            nominalAccountViews.Query.Filters.Add(new Filter
                                                  {
                                                      Name = "AccountDepartment",
                                                      Value = nominalSpecification.Department
                                                  });
            // When no account matches, the DTO's Name keeps its previous value, but the reference,
            // cost centre and department are still copied below.
            if (nominalAccountViews.First != null)
            {
                purchaseOrderLine.NominalAccountDTO.Name = nominalAccountViews.First.AccountName;
            }
            purchaseOrderLine.NominalAccountDTO.AccountReference = nominalSpecification.Reference;
            purchaseOrderLine.NominalAccountDTO.CostCentre = nominalSpecification.CostCentre;
            purchaseOrderLine.NominalAccountDTO.Department = nominalSpecification.Department;
        }

        /// <summary>
        ///     Populates the delivery address from the purchase order object
        /// </summary>
        /// <param name="popOrder">POPOrderReturn object</param>
        /// <param name="purchaseOrderDTO">Purchase Order to be populated</param>
        private void PopulateDeliveryAddress(POPOrderReturn popOrder, PurchaseOrderDTO purchaseOrderDTO)
        {
            // Overwrites the AccountName that PopulateOrder set, using the same supplier name.
            purchaseOrderDTO.AccountName = popOrder.Supplier.Name;
            var purchaseOrderDeliveryAddress = popOrder.POPDocDelAddress;
            purchaseOrderDTO.AddressLine1 = purchaseOrderDeliveryAddress.AddressLine1;
            purchaseOrderDTO.PostalName = purchaseOrderDeliveryAddress.PostalName;
            purchaseOrderDTO.AddressLine2 = purchaseOrderDeliveryAddress.AddressLine2;
            purchaseOrderDTO.AddressLine3 = purchaseOrderDeliveryAddress.AddressLine3;
            purchaseOrderDTO.AddressLine4 = purchaseOrderDeliveryAddress.AddressLine4;
            purchaseOrderDTO.DeliveryPostcode = purchaseOrderDeliveryAddress.PostCode;
            purchaseOrderDTO.Contact = purchaseOrderDeliveryAddress.Contact;
            purchaseOrderDTO.Telephone = purchaseOrderDeliveryAddress.TelephoneNo;
            purchaseOrderDTO.Fax = purchaseOrderDeliveryAddress.FaxNo;
            purchaseOrderDTO.Email = purchaseOrderDeliveryAddress.EmailAddress;
            purchaseOrderDTO.TaxNumber = purchaseOrderDeliveryAddress.TaxNo;
            purchaseOrderDTO.TaxCode = purchaseOrderDeliveryAddress.TaxCode.Name;
            // Reads the tax rate from the delivery address tax code's Rate, where line tax items
            // use TaxRate. A rate of 20 gives "20%".
            purchaseOrderDTO.TaxRate = purchaseOrderDeliveryAddress.TaxCode.Rate + "%";
            purchaseOrderDTO.CountryCode = purchaseOrderDeliveryAddress.CountryCode.Code;
            // The settlement days are cast to int before storing.
            purchaseOrderDTO.SettlementDays = (int)popOrder.SettlementDiscountDays;
            purchaseOrderDTO.SettlementDiscount = popOrder.SettlementDiscPercent;
            purchaseOrderDTO.OrderDiscountSurchargeDiscount = popOrder.DocumentDiscountPercent;
            purchaseOrderDTO.DocumentCreatedBy = popOrder.DocumentCreatedBy;

            // Copies the order's twenty header analysis codes into the header DTO; line analysis
            // codes are filled separately by PopulateDetailAnlaysisCode.
            purchaseOrderDTO.AnalysisCodesDTO.AnalysisCode1 = popOrder.AnalysisCode1;
            purchaseOrderDTO.AnalysisCodesDTO.AnalysisCode2 = popOrder.AnalysisCode2;
            purchaseOrderDTO.AnalysisCodesDTO.AnalysisCode3 = popOrder.AnalysisCode3;
            purchaseOrderDTO.AnalysisCodesDTO.AnalysisCode4 = popOrder.AnalysisCode4;
            purchaseOrderDTO.AnalysisCodesDTO.AnalysisCode5 = popOrder.AnalysisCode5;
            purchaseOrderDTO.AnalysisCodesDTO.AnalysisCode6 = popOrder.AnalysisCode6;
            purchaseOrderDTO.AnalysisCodesDTO.AnalysisCode7 = popOrder.AnalysisCode7;
            purchaseOrderDTO.AnalysisCodesDTO.AnalysisCode8 = popOrder.AnalysisCode8;
            purchaseOrderDTO.AnalysisCodesDTO.AnalysisCode9 = popOrder.AnalysisCode9;
            purchaseOrderDTO.AnalysisCodesDTO.AnalysisCode10 = popOrder.AnalysisCode10;
            purchaseOrderDTO.AnalysisCodesDTO.AnalysisCode11 = popOrder.AnalysisCode11;
            purchaseOrderDTO.AnalysisCodesDTO.AnalysisCode12 = popOrder.AnalysisCode12;
            purchaseOrderDTO.AnalysisCodesDTO.AnalysisCode13 = popOrder.AnalysisCode13;
            purchaseOrderDTO.AnalysisCodesDTO.AnalysisCode14 = popOrder.AnalysisCode14;
            purchaseOrderDTO.AnalysisCodesDTO.AnalysisCode15 = popOrder.AnalysisCode15;
            purchaseOrderDTO.AnalysisCodesDTO.AnalysisCode16 = popOrder.AnalysisCode16;
            purchaseOrderDTO.AnalysisCodesDTO.AnalysisCode17 = popOrder.AnalysisCode17;
            purchaseOrderDTO.AnalysisCodesDTO.AnalysisCode18 = popOrder.AnalysisCode18;
            purchaseOrderDTO.AnalysisCodesDTO.AnalysisCode19 = popOrder.AnalysisCode19;
            purchaseOrderDTO.AnalysisCodesDTO.AnalysisCode20 = popOrder.AnalysisCode20;
        }

        /// <summary>
        ///     Populates the PO Line's Unit Price Discount
        /// </summary>
        /// <param name="popOrderReturnLine">POPOrderReturnLine object</param>
        /// <param name="purchaseOrderFreeTextDTO">OrderFreeTextDTO object</param>
        private void PopulateUnitPriceDiscount(POPOrderReturnLine popOrderReturnLine, OrderFreeTextDTO purchaseOrderFreeTextDTO)
        {
            // Stores the unit discount in its default string form rather than as a number.
            purchaseOrderFreeTextDTO.UnitDiscount = popOrderReturnLine.UnitDiscountValue.ToString();
        }

        #endregion

        #region Find Methods

        /// <summary>
        ///     Gets a POPOrderItems instance that encapsulates querying the Sage Purchase Orders
        /// </summary>
        /// <returns></returns>
        protected virtual POPOrderItemViews GetViewsCollectionObject()
        {
            // Overridable factory, so a subclass can supply a different view collection to
            // FilterPurchaseOrders.
            return new POPOrderItems();
        }

        /// <summary>
        /// Filter by the order status enumeration
        /// </summary>
        /// <param name="orderStatusFetchEnum">The order status enumeration</param>
        /// <param name="supplierName">Name of the Supplier</param>
        /// <returns>Returns the orders that match that match the orderstatusfetchenum</returns>
        protected internal virtual POPOrderItemViews FilterPurchaseOrders(OrderStatusFetchEnum orderStatusFetchEnum, string supplierName, POPOrderItems popOrders = null)
        {
            // A collection passed in is filtered in place, so its earlier filters and sorts stay
            // and these are added to them. Without one, a new collection comes from
            // GetViewsCollectionObject.
            POPOrderItemViews orders = popOrders == null ? GetViewsCollectionObject() : popOrders;
            orders.Query.Sorts.Add(new Sort("DocumentNo", false));
            // Completed and Live each add an equality filter on the status plus an exclusion of
            // on-hold orders. NotCompleted only excludes complete orders, and any other enum value
            // adds no status filter.
            switch (orderStatusFetchEnum)
            {
                case OrderStatusFetchEnum.NotCompleted:
                    orders.Query.Filters.Add(new Filter("DocumentStatus", FilterOperator.NotEquals, DocumentStatusEnum.EnumDocumentStatusComplete));
                    break;

                case OrderStatusFetchEnum.Completed:
                    orders.Query.Filters.Add(new Filter("DocumentStatus", DocumentStatusEnum.EnumDocumentStatusComplete));
                    orders.Query.Filters.Add(new Filter("DocumentStatus", FilterOperator.NotEquals, DocumentStatusEnum.EnumDocumentStatusOnHold));
                    break;

                case OrderStatusFetchEnum.Live:
                    orders.Query.Filters.Add(new Filter("DocumentStatus", DocumentStatusEnum.EnumDocumentStatusLive));
                    orders.Query.Filters.Add(new Filter("DocumentStatus", FilterOperator.NotEquals, DocumentStatusEnum.EnumDocumentStatusOnHold));
                    break;
            }
            // The supplierName argument is matched against AccountReference; a null, empty or
            // whitespace value adds no supplier filter.
            if (!string.IsNullOrWhiteSpace(supplierName))
            {
                orders.Query.Filters.Add(new Filter("AccountReference", supplierName));
            }
            return orders;
        }

        /// <summary>
        ///     Gets a Purchaser Order object based on a document number
        /// </summary>
        /// <param name="documentNo">Document number of the Order</param>
        /// <returns></returns>
        protected POPOrderReturn FindPurchaseOrder(string documentNo)
        {
            // Takes the first order whose DocumentNo matches. Callers treat a null result as not
            // found.
            var purchaseOrders = new POPOrders();
            purchaseOrders.Query.Filters.Add(new Filter("DocumentNo", documentNo));
            purchaseOrders.Find();
            return purchaseOrders.First;
        }

        /// <summary>
        /// Finds the confirmation intention value by the given/passed value
        /// </summary>
        /// <param name="name"></param>
        /// <returns></returns>
        public POPConfirmationIntentEnum FindConfirmationValue(string name)
        {
            POPConfirmationIntentEnum enumName;
            // Case-insensitive parse. On failure the out value is the enum's default (zero), which
            // is returned with no error, and a numeric string parses to that number even if it
            // names no member.
            Enum.TryParse(name, true, out enumName);
            return enumName;
        }

        /// <summary>
        ///     Gets a POP Order object based on a document number
        /// </summary>
        /// <param name="documentNo">Document number of the Order</param>
        /// <returns></returns>
        public POPOrder FindPOPOrder(string documentNo)
        {
            // Queries the order item views rather than POPOrders and returns the POPOrder behind
            // the first match, or null when nothing matches.
            var porders = new POPOrderItems();
            porders.Query.Filters.Add(new Filter("DocumentNo", documentNo));
            porders.Find();

            var queryResult = porders.First;
            if (queryResult == null)
                return null;

            return queryResult.Order;
        }

        #endregion

        #region Landed Cost Types

        /// <summary>
        ///     Gets the landed cost types
        /// </summary>
        /// <returns></returns>
        public List<CodeAndNameDTO> GetLandedCostTypes()
        {
            // Code and name are both the member name with every "Enum" removed, the same form used
            // for LandedCostType in PopulateOrderLine.
            return Enum.GetNames(typeof(LandedCostsTypeEnum)).Select(name => new CodeAndNameDTO(name.Replace("Enum", string.Empty), name.Replace("Enum", string.Empty))).ToList();
        }

        /// <summary>
        ///     Finds a landed cost type by name (or code - same thing in this instance)
        /// </summary>
        /// <param name="landedCostType">Name or code of the landed cost type</param>
        /// <returns></returns>
        public bool FindLandedCostType(string landedCostType)
        {
            // Exact, case-sensitive match against the stripped names, with null compared as an
            // empty string. A name still carrying "Enum" therefore finds no match.
            return GetLandedCostTypes().Any(costType => (costType.Name ?? "") == (landedCostType ?? ""));
        }

        #endregion

        #region Confirm

        public POPPrintOrderItem FindPrintPOPOrder(string documentNo)
        {
            // Returns the first print view item for the document number, or null when the query
            // finds none.
            var porders = new POPPrintOrderReturnItems();
            porders.Query.Filters.Add(new Filter("DocumentNo", documentNo));
            porders.Find();

            var queryResult = porders.First;
            if (queryResult == null)
                return null;

            return queryResult;
        }

        #endregion

        #region Odata
        /// <summary>
        /// Builds one row per purchase order holding only the requested fields. The rows are
        /// ordered by document number, limited to the requested codes and, for purchase order
        /// arguments, filtered by supplier, document type and status.
        /// </summary>
        public List<object> OrdersByFieldsAsObjects(BrowseGetDataArgs dataArgs)
        {
            var result = new List<object>();
            var pos = new PurchaseOrderViews();

            foreach (var fldName in dataArgs.GetTheseFields)
            {
                pos.Query.Columns.Add(new Column(fldName));
            }

            pos.Query.Sorts.Add(new Sort("DocumentNo", false));

            // The IN filter with InOperator.Or matches any of the requested document numbers. A
            // null code list leaves every document eligible.
            if (dataArgs.GetTheseCodes != null)
            {
                var inFilter = InFilter.CreateNew("DocumentNo", InOperator.Or, dataArgs.GetTheseCodes.ToArray());
                pos.Query.Filters.Add(inFilter);
            }

            var orderArgs = dataArgs as PurchaseOrderDataServiceArgs;

            if (orderArgs != null)
            {
                if (!string.IsNullOrWhiteSpace(orderArgs.AccountName))
                {
                    pos.Query.Filters.Add(new Filter("SupplierAccountNumber", orderArgs.AccountName));
                }
                // Added whenever the arguments are PurchaseOrderDataServiceArgs, so the document
                // type always narrows this path, unlike the optional supplier filter.
                pos.Query.Filters.Add(new Filter("DocumentTypeID", orderArgs.PurchaseOrderTypeEnum));

                // Same status rules as FilterPurchaseOrders, applied to the view's
                // DocumentStatusID column.
                switch (orderArgs.OrderStatus)
                {
                    case OrderStatusFetchEnum.NotCompleted:
                        pos.Query.Filters.Add(new Filter("DocumentStatusID", FilterOperator.NotEquals, DocumentStatusEnum.EnumDocumentStatusComplete));
                        break;

                    case OrderStatusFetchEnum.Completed:
                        pos.Query.Filters.Add(new Filter("DocumentStatusID", DocumentStatusEnum.EnumDocumentStatusComplete));
                        pos.Query.Filters.Add(new Filter("DocumentStatusID", FilterOperator.NotEquals, DocumentStatusEnum.EnumDocumentStatusOnHold));
                        break;

                    case OrderStatusFetchEnum.Live:
                        pos.Query.Filters.Add(new Filter("DocumentStatusID", DocumentStatusEnum.EnumDocumentStatusLive));
                        pos.Query.Filters.Add(new Filter("DocumentStatusID", FilterOperator.NotEquals, DocumentStatusEnum.EnumDocumentStatusOnHold));
                        break;
                }
            }

            // The large data set operation receives the view, this DocumentNo filter, a selector
            // that reads DocumentNo from each row, a batch size of 1000 and a per-row callback. A
            // DocumentNo greater than an empty string also leaves out rows with an empty document
            // number.
            const int largeDataSetBatchSize = 1000;
            var noDocumentNoFilter = new Filter("DocumentNo", FilterOperator.GreaterThan, string.Empty);
            pos.Query.Filters.Add(noDocumentNoFilter);
            // Declared before assignment because C# does not let a lambda in a variable's own
            // initializer read that variable. The callback needs operation to set Cancel.
            Sage.Common.EnumerableOperations.LargeDataSetEnumerableOperation operation = null;
            operation = Sage.Common.EnumerableOperations.LargeDataSetEnumerableOperation.Op(
                                                            pos,
                                                            noDocumentNoFilter,
                                                            (view =>
                                                                    ((PurchaseOrderView)view).DocumentNo),
                                                            largeDataSetBatchSize,
                                                            view =>
                                                            {
                                                                // On cancellation the operation is told to stop and
                                                                // WasCancelled is set, yet the current row is still
                                                                // added to the result.
                                                                if (dataArgs.Token.IsCancellationRequested)
                                                                {
                                                                    operation.Cancel = true;
                                                                    dataArgs.WasCancelled = true;
                                                                }
                                                                result.Add(CreatePOResultSet(view, dataArgs.GetTheseFields, dataArgs));
                                                                return 0;
                                                            });

            // Nothing is read until Evaluate runs. The callbacks fill result during this call, so
            // the list is complete only after it returns.
            operation.Evaluate();

            return result;
        }

        /// <summary>
        ///     Creates an order result set from the ObjectStore object
        /// </summary>
        /// <param name="view">ObjectStore object encapsulating the view</param>
        /// <param name="fields">The fields to extract</param>
        /// <param name="dataArgs"></param>
        /// <returns></returns>
        private List<object> CreatePOResultSet(object view, List<string> fields, BrowseGetDataArgs dataArgs)
        {
            var moView = (MetaDataObject)view;
            // The row has one slot more than the number of requested fields. Slots are filled only
            // at indexes below fields.Count, so the last slot stays null.
            var row = new object[fields.Count + 1];

            foreach (Field fld in moView.Fields)
            {
                // Places each view field at the position of its name in the requested list. For
                // fields ["DocumentNo", "Total"], DocumentNo goes to slot 0 and Total to slot 1. A
                // field not requested is skipped, and with a duplicate name only the first slot is
                // filled.
                var index = fields.FindIndex(x => (x ?? "") == (fld.Name ?? ""));
                if (index >= 0)
                {
                    row[index] = MappingFunction(fld, moView);
                }
            }

            // Disposes the view row once its values have been copied into the array.
            moView.Dispose();

            return row.ToList();
        }

        /// <summary>
        ///     Gets the details for a purchase except for the detail lines
        /// </summary>
        /// <param name="fieldName">Field name of the the external id column</param>
        /// <param name="value">Value of the item</param>
        /// <returns></returns>
        public PurchaseOrderDTO GetPurchaseOrderDetailsByExternalID(string fieldName, string value)
        {
            // Header only: the order found through the external id goes to PopulatePurchaseOrder,
            // and no lines are read.
            var order = _purchaseOrderByExternalId.Find(fieldName, value);
            return PopulatePurchaseOrder(order, null);
        }

        #endregion

        public POPOrderReturn FindPurchaseReturn(string documentNo)
        {
            // The using block disposes the returns collection after First has been read and
            // returned. The result is the first return with that document number, or null.
            using (var returns = new POPReturns())
            {
                returns.Query.Filters.Add(new Filter("DocumentNo", documentNo));
                returns.Find();
                return returns.First;
            }
        }

        /// <summary>
        /// Attempts to retrieve the PopSetting from the cache then gets it from the Ledger on failure.
        /// </summary>
        /// <param name="cacheManager">The target cache manager</param>
        /// <returns>Returns the PopSettings</returns>
        public POPSetting GetPOPSetting(ICacheManager cacheManager)
        {
            var cacheHit = false;

            // Cached at company level under the purchase orders module name and the key
            // "POPSetting". GetPOPSettingInternal builds the value only when the cache has none.
            return (POPSetting)cacheManager.GetCacheItem(
                CacheLevel.CompanyLevel,
                ModuleTypeEnum.PurchaseOrders.ToString(),
                "POPSetting",
                GetPOPSettingInternal,
                ref cacheHit);
        }

        /// <summary>
        /// Ignores its string argument and reads the settings from a newly created POP ledger on
        /// each call, which is why GetPOPSetting caches the result.
        /// </summary>
        public POPSetting GetPOPSettingInternal(string a)
        {
            var pop = POPLedger.CreateNew();
            return pop.Setting;
        }
    }
}
