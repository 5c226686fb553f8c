/*
 * Reads Sage 200 sales order processing documents (orders, quotations, returns, invoices and
 * credit notes) and copies them into DTOs. It also finds those documents by number, builds
 * filtered and paged browse queries, deletes flagged lines, and caches the SOP ledger settings. In
 * the main read path, GetOrder calls PopulateOrder, which runs the virtual InternalPopulateOrder
 * and its header helpers. PopulateOrderLine then maps each line, switching on its line type.
 * Download events are published for the header and for each line. Sage objects are then either
 * attached to the DTOs or disposed. Line numbers come from the parent's Children count, so each
 * line must be mapped before it is added to that collection.
 */
namespace Prilelia.Sage200.Finance.Server.SOP
{
    using System;
    using System.Collections.Generic;
    using System.Linq;
    using Prilelia.DTO.Base;
    using Prilelia.DTO.Base.Interfaces;
    using Prilelia.DTO.Base.Models;
    using Prilelia.Sage200.Finance.Server.NominalLedger;
    using Prilelia.Sage200.Finance.Server.OrderProcessing;
    using Prilelia.Sage200.Finance.Server.Stock;
    using Prilelia.Sage200.Finance.Server.Types;
    using Prilelia.Sage200.Finance.Server.Types.OrderProcessing.Detail;
    using Prilelia.Sage200.Finance.Server.Types.OrderProcessing.Header;
    using Prilelia.Sage200.Finance.Server.Types.SalesOrder.Detail;
    using Prilelia.Sage200.Finance.Server.Types.SalesOrder.Header;
    using Prilelia.Sage200.Finance.Types.Browse;
    using Prilelia.Sage200.Types.DAO;
    using static global::Sage.Accounting.Application;
    using global::Sage.Accounting.Common;
    using global::Sage.Accounting.Exceptions;
    using global::Sage.Accounting.Exceptions.Commercials;
    using global::Sage.Accounting.Exceptions.Financials;
    using global::Sage.Accounting.Exceptions.ProjectCosting;
    using global::Sage.Accounting.OrderProcessing;
    using global::Sage.Accounting.PriceBook;
    using global::Sage.Accounting.ProjectCosting;
    using global::Sage.Accounting.ProjectCosting.Integration;
    using global::Sage.Accounting.Reports;
    using global::Sage.Accounting.SalesLedger;
    using global::Sage.Accounting.SOP;
    using global::Sage.Accounting.SOP.Views;
    using global::Sage.Accounting.SystemManager;
    using global::Sage.Accounting.TradeLedger;
    using global::Sage.Common;
    using global::Sage.Common.Collections.Generic;
    using global::Sage.Common.Data;
    using global::Sage.Common.DataAccess;
    using global::Sage.Common.Enums;
    using global::Sage.Common.EnumerableOperations;
    using global::Sage.Common.Expressions;
    using global::Sage.Common.Helper;
    using global::Sage.ObjectStore;
    using global::Sage.ObjectStore.Builder;
    using global::Sage.Utils;
    using Microsoft.VisualBasic;
    using Microsoft.VisualBasic.CompilerServices;

    /// <summary>
    /// Base data access for sales order processing documents.
    /// </summary>
    public abstract class SOPDAOBase : OrderSDAO, ISOPDAOBase
    {
        /// <summary>
        /// Nominal account lookup service. PopulateOrderLine uses it only for standard item lines,
        /// to fetch the account name that matches the line's reference, cost centre and department.
        /// </summary>
        private readonly INominalAccountSDAO _nominalAccountSDAO;

        /// <summary>
        /// Fills a DTO's external identifier from a sales order. PopulateExternalId calls it only
        /// when the document object is a SOPOrder.
        /// </summary>
        private readonly IItemByExternalId<SOPOrder> _salesOrderByExternalId;

        /// <summary>
        /// The service aggregate and stock service go to the base OrderSDAO constructor, which runs
        /// before these checks. The two lookups are kept for the mapping methods of this class.
        /// </summary>
        protected SOPDAOBase(
            IDAOServiceAggregate daoServiceAggregate,
            IStockSDAO stockSDAO,
            INominalAccountSDAO nominalAccountSDAO,
            IItemByExternalId<SOPOrder> salesOrderByExternalId)
            : base(daoServiceAggregate, stockSDAO)
        {
            // A null argument throws ArgumentNullException naming the parameter, so an instance
            // never holds a null lookup service.
            this._nominalAccountSDAO = nominalAccountSDAO ?? throw new ArgumentNullException("nominalAccountSDAO");
            this._salesOrderByExternalId = salesOrderByExternalId ?? throw new ArgumentNullException("salesOrderByExternalId");
        }

        /// <summary>
        /// Builds one DTO of type TOrder from a Sage document and, unless headerOnly is set, one
        /// TDetail child per line. When preserveSageObj is true, the Sage header and line objects
        /// are stored on the DTOs in SageObject for later update or delete calls. Otherwise each
        /// object is disposed as soon as it has been mapped and published. Returns null for a null
        /// document.
        /// </summary>
        protected SalesOrderDTOBase GetOrder<TOrder, TDetail>(SOPOrderReturn sopOrder, bool preserveSageObj, bool headerOnly)
            where TOrder : SalesOrderDTOBase, new()
            where TDetail : SalesOrderItemDTO, new()
        {
            // A failed lookup reaches this method as null. Returning null lets callers such as
            // GetOrders raise their own error naming the document number.
            if (sopOrder == null)
            {
                return null;
            }

            var salesOrder = this.PopulateOrder(sopOrder, new TOrder());
            // The header event is published after the header fields are mapped but before any line
            // is converted. A subscriber therefore sees the header DTO without the children this
            // method adds.
            EventPublisher.Publish(new Prilelia.Sage200.Server.Types.Interfaces.DownloadArgument(ModuleTypeEnum.SalesOrder, sopOrder, salesOrder));
            // With headerOnly set, the lines are not read, converted or disposed; only the header
            // object is handled below.
            if (!headerOnly)
            {

                foreach (SOPOrderReturnLine sopLine in (PersistentObjectCollection)sopOrder.Lines)
                {
                    // PopulateOrderLine numbers the line from the current Children count, so it
                    // has to run before AddChild. The first line gets number 1, the second 2, and
                    // so on.
                    var salesOrderItemDTO = this.PopulateOrderLine(salesOrder, sopLine, new TDetail());
                    salesOrder.Children.AddChild(salesOrderItemDTO);
                    EventPublisher.Publish(new Prilelia.Sage200.Server.Types.Interfaces.DownloadArgument(ModuleTypeEnum.SalesOrder, sopLine, salesOrderItemDTO));
                    // Keeping the line object lets later operations act on the same Sage line
                    // without fetching the document again.
                    if (preserveSageObj)
                    {
                        salesOrderItemDTO.SageObject = sopLine;
                    }
                    else
                    {
                        // The line is disposed only after its download event has been published,
                        // so subscribers receive it before disposal.
                        sopLine.Dispose();
                    }
                }
            }

            // The header object is kept or disposed only after every line has been handled,
            // because the lines were read through its Lines collection.
            if (preserveSageObj)
            {
                salesOrder.SageObject = sopOrder;
            }
            else
            {
                sopOrder.Dispose();
            }

            return salesOrder;
        }

        /// <summary>
        /// Public entry point. It has the same argument checks and exceptions as
        /// GetCustomerAddressesInternal.
        /// </summary>
        public List<DeliveryAddressDTO> GetCustomerAddresses(string customerName)
        {
            return this.GetCustomerAddressesInternal(customerName);
        }

        /// <summary>
        /// External identifiers are copied only when the document is a SOPOrder or a type derived
        /// from it. For any other document type the DTO's external id is left untouched.
        /// </summary>
        protected virtual void PopulateExternalId(SOPOrderReturn sopOrder, SalesOrderDTOBase salesOrder)
        {
            if (sopOrder is SOPOrder sopO)
            {
                this._salesOrderByExternalId.PopulateExternalId(sopO, salesOrder);
            }
        }

        /// <summary>
        /// DateTime.MinValue is treated as "no date set". In that case the DTO property keeps
        /// whatever value it already had instead of receiving the minimum date.
        /// </summary>
        protected virtual void PopulateDeliveryDates(SOPOrderReturn sopOrder, SalesOrderDTOBase salesOrder)
        {
            if (sopOrder.PromisedDeliveryDate != DateTime.MinValue)
            {
                salesOrder.PromiseDeliveryDate = sopOrder.PromisedDeliveryDate;
            }

            if (sopOrder.RequestedDeliveryDate != DateTime.MinValue)
            {
                salesOrder.RequestDeliveryDate = sopOrder.RequestedDeliveryDate;
            }
        }

        /// <summary>
        /// Copies one Sage order line into the supplied DTO and returns that same DTO. The line
        /// type selects which fields and helpers apply. Spare fields, quantities, completion flag,
        /// analysis codes, line number and Id are set for every type afterwards. salesOrder is read
        /// only for its Children count, so the caller must add the returned line to Children
        /// afterwards to keep numbering consecutive.
        /// </summary>
        public virtual SalesOrderItemDTO PopulateOrderLine(SalesOrderDTOBase salesOrder, SOPOrderReturnLine sopOrderLine, SalesOrderItemDTO salesOrderLine)
        {
            salesOrderLine.ItemDescription = sopOrderLine.ItemDescription;

            // Each case casts to the concrete class for its LineType. If the type value and the
            // object's class disagree, the cast throws InvalidCastException. A line type outside
            // these four cases gets only ItemDescription and the common fields below.
            switch (sopOrderLine.LineType)
            {
                case LineTypeEnum.EnumLineTypeStandard:
                    var sopOrderStandardLine = (SOPStandardItemLine)sopOrderLine;
                    salesOrderLine.LineType = global::Prilelia.Sage200.Finance.Server.Types.OrderProcessing.Detail.LineType.Item;
                    salesOrderLine.Name = sopOrderStandardLine.Item.Name;
                    salesOrderLine.Code = sopOrderStandardLine.ItemCode;
                    salesOrderLine.Warehouse = sopOrderStandardLine.WarehouseItem.Warehouse.Name;
                    // The Sage fulfilment method is translated to this server's own fulfilment
                    // value by ConvertFulfilmentEnum.
                    salesOrderLine.Fulfilment = new ConvertFulfilmentEnum().Convert(sopOrderStandardLine.FulfilmentMethod);
                    // LineQuantity is converted to a nullable double for the DTO; the other
                    // quantities are assigned as they come.
                    salesOrderLine.LineQuantity = (double?)sopOrderStandardLine.LineQuantity;
                    salesOrderLine.AllocatedQuantity = sopOrderStandardLine.AllocatedQuantity;
                    salesOrderLine.UnitPrice = sopOrderStandardLine.UnitSellingPrice;
                    salesOrderLine.Unit = sopOrderStandardLine.SellingUnitDescription;
                    salesOrderLine.UnitCost = sopOrderLine.CostPrice;

                    if (sopOrderStandardLine.RequestedDeliveryDate != DateTime.MinValue)
                    {
                        salesOrderLine.RequestDeliveryDate = sopOrderStandardLine.RequestedDeliveryDate;
                    }

                    if (sopOrderStandardLine.PromisedDeliveryDate != DateTime.MinValue)
                    {
                        salesOrderLine.PromiseDeliveryDate = sopOrderStandardLine.PromisedDeliveryDate;
                    }

                    // The account name comes from a separate lookup. If no account matches, the
                    // null-conditional leaves Name null, while the reference, cost centre and
                    // department are still copied straight from the line's specification.
                    var nominalAccountDTO = this._nominalAccountSDAO.FetchBrowseDTO(sopOrderStandardLine.NominalSpecification.Reference, sopOrderStandardLine.NominalSpecification.CostCentre, sopOrderStandardLine.NominalSpecification.Department);
                    salesOrderLine.NominalAccountDTO.AccountReference = sopOrderStandardLine.NominalSpecification.Reference;
                    salesOrderLine.NominalAccountDTO.Name = nominalAccountDTO?.Name;
                    salesOrderLine.NominalAccountDTO.CostCentre = sopOrderStandardLine.NominalSpecification.CostCentre;
                    salesOrderLine.NominalAccountDTO.Department = sopOrderStandardLine.NominalSpecification.Department;

                    salesOrderLine.LineTaxValue = sopOrderStandardLine.LineTaxValue;
                    salesOrderLine.LineNet = sopOrderStandardLine.LineTotalValue;

                    // Gross is net plus tax. For example, a line total of 100.00 with tax of 20.00
                    // gives a LineGross of 120.00. The same sum is used for charge and free-text
                    // lines.
                    salesOrderLine.LineGross = sopOrderStandardLine.LineTotalValue + sopOrderStandardLine.LineTaxValue;
                    salesOrderLine.SellingUnitWeight = sopOrderStandardLine.SellingUnitWeight;

                    // These helpers run after the direct assignments above. The UnitPrice and
                    // UnitCost set by PopulateUnitPriceDiscount are what the DTO ends with, and
                    // that helper is the only place UnitDiscount is set for item lines.
                    this.PopulateNominalSpecification(sopOrderStandardLine.NominalSpecification, salesOrderLine);
                    this.PopulatePickingListAndDespatchNote(sopOrderStandardLine, salesOrderLine);
                    this.PopulateUnitPriceDiscount(sopOrderStandardLine, salesOrderLine);
                    this.PopulateTaxItems(sopOrderStandardLine, salesOrderLine);
                    this.PopulateProjectAnalysis(sopOrderLine, salesOrderLine);
                    break;

                // Additional charge lines carry no item name, warehouse, fulfilment, delivery
                // dates or nominal account name; only the values and helper-set fields apply.
                case LineTypeEnum.EnumLineTypeCharge:
                    var sopOrderAdditionalChargeLine = (SOPAdditionalChargeLine)sopOrderLine;
                    salesOrderLine.LineType = global::Prilelia.Sage200.Finance.Server.Types.OrderProcessing.Detail.LineType.AdditionalCharge;
                    salesOrderLine.Code = sopOrderAdditionalChargeLine.ItemCode;
                    salesOrderLine.UnitPrice = sopOrderAdditionalChargeLine.UnitSellingPrice;
                    salesOrderLine.LineTaxValue = sopOrderLine.LineTaxValue;
                    salesOrderLine.LineNet = sopOrderLine.LineTotalValue;
                    salesOrderLine.LineGross = sopOrderLine.LineTotalValue + sopOrderLine.LineTaxValue;
                    salesOrderLine.UnitDiscount = sopOrderLine.UnitDiscountValue.ToString();
                    salesOrderLine.UnitCost = sopOrderLine.CostPrice;
                    salesOrderLine.LineQuantity = (double?)sopOrderAdditionalChargeLine.LineQuantity;

                    this.PopulateNominalSpecification(sopOrderAdditionalChargeLine.NominalSpecification, salesOrderLine);
                    this.PopulatePickingListAndDespatchNote(sopOrderAdditionalChargeLine, salesOrderLine);
                    this.PopulateUnitPriceDiscount(sopOrderAdditionalChargeLine, salesOrderLine);
                    this.PopulateTaxItems(sopOrderAdditionalChargeLine, salesOrderLine);
                    this.PopulateProjectAnalysis(sopOrderLine, salesOrderLine);
                    break;

                // Free-text lines get the same value, tax, nominal and project fields as charge
                // lines, plus a confirmation setting.
                case LineTypeEnum.EnumLineTypeFreeText:
                    var sopOrderFreeTextLine = (SOPFreeTextLine)sopOrderLine;

                    salesOrderLine.LineType = global::Prilelia.Sage200.Finance.Server.Types.OrderProcessing.Detail.LineType.FreeText;
                    salesOrderLine.LineQuantity = (double?)sopOrderFreeTextLine.LineQuantity;
                    salesOrderLine.UnitPrice = sopOrderFreeTextLine.UnitSellingPrice;
                    salesOrderLine.LineGross = sopOrderLine.LineTotalValue + sopOrderLine.LineTaxValue;
                    salesOrderLine.UnitDiscount = sopOrderLine.UnitDiscountValue.ToString();
                    salesOrderLine.LineTaxValue = sopOrderLine.LineTaxValue;
                    salesOrderLine.UnitCost = sopOrderLine.CostPrice;
                    salesOrderLine.LineNet = sopOrderLine.LineTotalValue;
                    this.PopulateNominalSpecification(sopOrderFreeTextLine.NominalSpecification, salesOrderLine);
                    // Enum.GetName returns the member name of the confirmation intent, or null if
                    // the stored value matches no defined member.
                    salesOrderLine.ConfirmationRequired = Enum.GetName(typeof(SOPConfirmationIntentEnum), sopOrderFreeTextLine.ConfirmationIntentType);
                    this.PopulatePickingListAndDespatchNote(sopOrderFreeTextLine, salesOrderLine);
                    this.PopulateUnitPriceDiscount(sopOrderFreeTextLine, salesOrderLine);
                    this.PopulateTaxItems(sopOrderFreeTextLine, salesOrderLine);
                    this.PopulateProjectAnalysis(sopOrderLine, salesOrderLine);
                    break;
                // Comment lines carry no prices, tax, nominal account or project analysis. Only
                // the two display flags are mapped, with the picking list flag given as "Y" or
                // "N".
                case LineTypeEnum.EnumLineTypeComment:
                    var sopOrderCommentLine = (SOPCommentLine)sopOrderLine;

                    salesOrderLine.LineType = global::Prilelia.Sage200.Finance.Server.Types.OrderProcessing.Detail.LineType.Comment;
                    salesOrderLine.ShowOnAccountDocs = sopOrderCommentLine.ShowOnCustomerDocs;
                    salesOrderLine.ShowOnPickingList = sopOrderCommentLine.ShowOnPickingListType == SOPShowOnPickingListEnum.Yes ? "Y" : "N";
                    break;
            }

            // Unset spare dates arrive as DateTime.MinValue. They are skipped so the DTO keeps its
            // own default instead of the minimum date.
            if (!sopOrderLine.SpareDate1.Equals(DateTime.MinValue))
            {
                salesOrderLine.SpareDate1 = sopOrderLine.SpareDate1;
            }

            if (!sopOrderLine.SpareDate2.Equals(DateTime.MinValue))
            {
                salesOrderLine.SpareDate2 = sopOrderLine.SpareDate2;
            }

            if (!sopOrderLine.SpareDate3.Equals(DateTime.MinValue))
            {
                salesOrderLine.SpareDate3 = sopOrderLine.SpareDate3;
            }

            salesOrderLine.SpareText1 = sopOrderLine.SpareText1;
            salesOrderLine.SpareText2 = sopOrderLine.SpareText2;
            salesOrderLine.SpareText3 = sopOrderLine.SpareText3;
            salesOrderLine.SpareBit1 = sopOrderLine.SpareBit1;
            salesOrderLine.SpareBit2 = sopOrderLine.SpareBit2;
            salesOrderLine.SpareBit3 = sopOrderLine.SpareBit3;
            salesOrderLine.SpareNumber1 = sopOrderLine.SpareNumber1;
            salesOrderLine.SpareNumber2 = sopOrderLine.SpareNumber2;
            salesOrderLine.SpareNumber3 = sopOrderLine.SpareNumber3;
            salesOrderLine.DespatchReceiptQuantity = sopOrderLine.DespatchReceiptQuantity;
            salesOrderLine.InvoiceCreditQuantity = sopOrderLine.InvoiceCreditQuantity;
            salesOrderLine.Complete = sopOrderLine.IsComplete;
            // If the order already holds two children when the third line is mapped, Count + 1
            // gives 3. The sequence number is set to the same value.
            salesOrderLine.LineNumber = salesOrder.Children.Count + 1;
            salesOrderLine.LineSequenceNumber = salesOrderLine.LineNumber;
            // The twenty line analysis codes are copied for every line type, comment lines
            // included.
            this.PopulateDetailAnlaysisCode(sopOrderLine, salesOrderLine);
            // The DTO Id is the Sage line's key, converted to a 64-bit number.
            salesOrderLine.Id = Convert.ToInt64((long)sopOrderLine.SOPOrderReturnLine);

            return salesOrderLine;
        }

        /// <summary>
        /// Fills the project code, title and cost items for one line through a line coordinator.
        /// Each access dereferences Project and the cost item objects that the coordinator returns.
        /// </summary>
        private void PopulateProjectAnalysis(SOPOrderReturnLine sopOrderLine, SalesOrderItemDTO salesOrderLine)
        {
            // The coordinator is built over a one-element list holding just this line and is
            // disposed when the block ends.
            using (var projectCoordinator = SOPOrderReturnLineCoordinatorFactory.Factory.CreateNew(new System.Collections.ArrayList() { sopOrderLine }))
            {
                salesOrderLine.SupplierProjectAccountingDTO.ProjectCode = projectCoordinator.Project.Code;
                salesOrderLine.SupplierProjectAccountingDTO.ProjectCodeTitle = projectCoordinator.Project.Title;

                // The cost item is filled only when the stock ledger of the line's document has
                // PostCOSForSOP enabled; otherwise CostItem stays at its DTO value. The revenue
                // item is copied in both cases.
                if (sopOrderLine.SOPOrderReturn.StockLedger.Setting.PostCOSForSOP)
                {
                    salesOrderLine.SupplierProjectAccountingDTO.CostItem = projectCoordinator.CostProjectCostItem.Code;
                }

                salesOrderLine.SupplierProjectAccountingDTO.RevenueItem = projectCoordinator.RevenueProjectCostItem.Code;
            };
        }

        /// <summary>
        /// Copies tax code name, rate and numeric code. The rate becomes text with a percent sign,
        /// so a rate of 20 gives "20%". The code is narrowed to a short for TaxCodeShort.
        /// </summary>
        private void PopulateTaxItems(SOPOrderReturnLine sopOrderReturnLine, SalesOrderItemDTO salesOrderFreeTextDto)
        {
            salesOrderFreeTextDto.TaxCode = sopOrderReturnLine.TaxCode.Name;
            salesOrderFreeTextDto.TaxRate = sopOrderReturnLine.TaxCode.TaxRate + "%";
            salesOrderFreeTextDto.TaxCodeShort = (short)sopOrderReturnLine.TaxCode.Code;
        }

        /// <summary>
        /// Maps all header fields through the overridable InternalPopulateOrder and returns the
        /// same DTO it was given, so callers can chain or cast it.
        /// </summary>
        protected SalesOrderDTOBase PopulateOrder(SOPOrderReturn sopOrder, SalesOrderDTOBase salesOrder)
        {
            this.InternalPopulateOrder(sopOrder, salesOrder);
            // Id is set after the overridable step, so it always ends as the document key whatever
            // an override writes.
            salesOrder.Id = Convert.ToInt64((long)sopOrder.SOPOrderReturn);

            return salesOrder;
        }

        /// <summary>
        /// Copies header values from the Sage document. Subclasses override this to add
        /// document-specific fields. Customer, Currency and Warehouse are dereferenced directly, so
        /// the document must have them loaded.
        /// </summary>
        protected virtual void InternalPopulateOrder(SOPOrderReturn sopOrder, SalesOrderDTOBase orderDTO)
        {
            orderDTO.DocumentNo = sopOrder.DocumentNo;
            orderDTO.Account = sopOrder.Customer.Reference;
            orderDTO.ShortName = sopOrder.Customer.ShortName;
            if (sopOrder.DocumentDate != DateTime.MinValue)
            {
                orderDTO.DocumentDate = sopOrder.DocumentDate;
            }

            orderDTO.ExchangeRate = sopOrder.ExchangeRate;
            orderDTO.Currency = sopOrder.Currency.Name;
            // The hold flag is "Y" only when the document status is on hold; every other status
            // gives "N".
            orderDTO.OnHold = sopOrder.DocumentStatus == DocumentStatusEnum.EnumDocumentStatusOnHold ? "Y" : "N";
            orderDTO.AccountDocumentNo = sopOrder.CustomerDocumentNo;
            orderDTO.AccountType = sopOrder.CustomerType.ToString();
            orderDTO.AccountName = sopOrder.Customer.Name;

            // The status text is the enum member name with the inherited DOCUMENT_STATUS_REPLACE
            // text removed, so the DTO carries a short status word. PopulateDetailForBrowse uses
            // the same conversion.
            orderDTO.Status = Enum.GetName(typeof(DocumentStatusEnum), sopOrder.DocumentStatus).Replace(DOCUMENT_STATUS_REPLACE, string.Empty);
            orderDTO.OrderValue = sopOrder.TotalGrossValue;
            orderDTO.TotalNetValue = sopOrder.TotalNetValue;
            orderDTO.TotalTaxValue = sopOrder.TotalTaxValue;
            orderDTO.TotalGrossValueIncSett = sopOrder.TotalGrossValueIncSett;
            orderDTO.SubtotalDiscountValue = sopOrder.SubtotalDiscountValue;
            orderDTO.DocumentDiscountValue = sopOrder.DocumentDiscountValue;
            orderDTO.SubtotalGoodsValue = sopOrder.SubtotalGoodsValue;
            // SupplyFrom holds the name of the document's warehouse.
            orderDTO.SupplyFrom = sopOrder.Warehouse.Name;

            if (sopOrder.RequestedDeliveryDate != DateTime.MinValue)
            {
                orderDTO.RequestDeliveryDate = sopOrder.RequestedDeliveryDate;
            }

            if (!sopOrder.SpareDate1.Equals(DateTime.MinValue))
            {
                orderDTO.SpareDate1 = sopOrder.SpareDate1;
            }

            if (!sopOrder.SpareDate2.Equals(DateTime.MinValue))
            {
                orderDTO.SpareDate2 = sopOrder.SpareDate2;
            }

            if (!sopOrder.SpareDate3.Equals(DateTime.MinValue))
            {
                orderDTO.SpareDate3 = sopOrder.SpareDate3;
            }

            orderDTO.SpareText1 = sopOrder.SpareText1;
            orderDTO.SpareText2 = sopOrder.SpareText2;
            orderDTO.SpareText3 = sopOrder.SpareText3;
            orderDTO.SpareBit1 = sopOrder.SpareBit1;
            orderDTO.SpareBit2 = sopOrder.SpareBit2;
            orderDTO.SpareBit3 = sopOrder.SpareBit3;
            orderDTO.SpareNumber1 = sopOrder.SpareNumber1;
            orderDTO.SpareNumber2 = sopOrder.SpareNumber2;
            orderDTO.SpareNumber3 = sopOrder.SpareNumber3;

            // The header helpers run in this order after the direct fields. PopulateDeliveryDates
            // runs last of the four, so its date assignments are the final ones.
            this.PopulateExternalId(sopOrder, orderDTO);
            this.PopulateDeliveryAddress(sopOrder, orderDTO);
            this.PopulatePaymentOrder(sopOrder, orderDTO);
            this.PopulateDeliveryDates(sopOrder, orderDTO);

            // Allocation, despatch, invoice and cancellation statuses are filled only when
            // SageVersionProvider reports a version above 19. On other versions these DTO
            // properties keep their defaults.
            if (SageVersionProvider.SageVersion > 19)
            {
                this.PopulateOrderStatus(sopOrder, orderDTO);
            }
        }

        /// <summary>
        /// Copies the twenty line-level analysis codes one to one, from code 1 through code 20.
        /// </summary>
        private void PopulateDetailAnlaysisCode(SOPOrderReturnLine sopOrder, SalesOrderItemDTO salesOrderItemDto)
        {
            salesOrderItemDto.AnalysisCodesDTO.AnalysisCode1 = sopOrder.AnalysisCode1;
            salesOrderItemDto.AnalysisCodesDTO.AnalysisCode2 = sopOrder.AnalysisCode2;
            salesOrderItemDto.AnalysisCodesDTO.AnalysisCode3 = sopOrder.AnalysisCode3;
            salesOrderItemDto.AnalysisCodesDTO.AnalysisCode4 = sopOrder.AnalysisCode4;
            salesOrderItemDto.AnalysisCodesDTO.AnalysisCode5 = sopOrder.AnalysisCode5;
            salesOrderItemDto.AnalysisCodesDTO.AnalysisCode6 = sopOrder.AnalysisCode6;
            salesOrderItemDto.AnalysisCodesDTO.AnalysisCode7 = sopOrder.AnalysisCode7;
            salesOrderItemDto.AnalysisCodesDTO.AnalysisCode8 = sopOrder.AnalysisCode8;
            salesOrderItemDto.AnalysisCodesDTO.AnalysisCode9 = sopOrder.AnalysisCode9;
            salesOrderItemDto.AnalysisCodesDTO.AnalysisCode10 = sopOrder.AnalysisCode10;
            salesOrderItemDto.AnalysisCodesDTO.AnalysisCode11 = sopOrder.AnalysisCode11;
            salesOrderItemDto.AnalysisCodesDTO.AnalysisCode12 = sopOrder.AnalysisCode12;
            salesOrderItemDto.AnalysisCodesDTO.AnalysisCode13 = sopOrder.AnalysisCode13;
            salesOrderItemDto.AnalysisCodesDTO.AnalysisCode14 = sopOrder.AnalysisCode14;
            salesOrderItemDto.AnalysisCodesDTO.AnalysisCode15 = sopOrder.AnalysisCode15;
            salesOrderItemDto.AnalysisCodesDTO.AnalysisCode16 = sopOrder.AnalysisCode16;
            salesOrderItemDto.AnalysisCodesDTO.AnalysisCode17 = sopOrder.AnalysisCode17;
            salesOrderItemDto.AnalysisCodesDTO.AnalysisCode18 = sopOrder.AnalysisCode18;
            salesOrderItemDto.AnalysisCodesDTO.AnalysisCode19 = sopOrder.AnalysisCode19;
            salesOrderItemDto.AnalysisCodesDTO.AnalysisCode20 = sopOrder.AnalysisCode20;
        }

        /// <summary>
        /// Copies only the reference, cost centre and department of the nominal specification into
        /// the line's nominal account DTO. The account name is not set here.
        /// </summary>
        private void PopulateNominalSpecification(NominalSpecification nominalSpecification, OrderFreeTextDTO salesOrderLine)
        {
            salesOrderLine.NominalAccountDTO.AccountReference = nominalSpecification.Reference;
            salesOrderLine.NominalAccountDTO.CostCentre = nominalSpecification.CostCentre;
            salesOrderLine.NominalAccountDTO.Department = nominalSpecification.Department;
        }

        /// <summary>
        /// Populates the detail level for browsing
        /// </summary>
        /// <param name="sopOrderItem">The object from which to populate from</param>
        /// <param name="salesOrder">The DTO to populate into</param>
        public void PopulateDetailForBrowse(SOPOrderItem sopOrderItem, SalesOrderDTOBase salesOrder)
        {
            // Lighter header mapping for browse lists, read from a browse item rather than a full
            // document. Unlike InternalPopulateOrder, DocumentDate is copied without the MinValue
            // check, and the customer document number is read through the item's Order.
            salesOrder.DocumentNo = sopOrderItem.DocumentNo;
            salesOrder.Account = sopOrderItem.AccountReference;
            salesOrder.AccountName = sopOrderItem.AccountName;
            salesOrder.DocumentDate = sopOrderItem.DocumentDate;
            salesOrder.AccountDocumentNo = sopOrderItem.Order.CustomerDocumentNo;
            salesOrder.OrderValue = sopOrderItem.DocumentValue;
            salesOrder.Status = Enum.GetName(typeof(DocumentStatusEnum), sopOrderItem.DocumentStatus).Replace(DOCUMENT_STATUS_REPLACE, string.Empty);
        }

        /// <summary>
        /// Fills the delivery address, then settlement, discount, creator, priority and header
        /// analysis codes. When the invoice address is used, the customer's main address fills the
        /// DTO. Otherwise the document's own delivery address does.
        /// </summary>
        private void PopulateDeliveryAddress(SOPOrderReturn sopOrder, SalesOrderDTOBase salesOrderDto)
        {
            // In this branch the telephone, fax, email, tax and country code fields are not set
            // and keep their DTO values; only name, lines, contact, postcode, city, county and
            // country come from the customer.
            if (sopOrder.UseInvoiceAddress)
            {
                salesOrderDto.PostalName = sopOrder.Customer.Name;
                salesOrderDto.UseInvoiceAddress = "Y";
                var traderAddress = sopOrder.Customer.MainAddress;
                salesOrderDto.AddressLine1 = traderAddress.AddressLine1;
                salesOrderDto.AddressLine2 = traderAddress.AddressLine2;
                salesOrderDto.AddressLine3 = traderAddress.AddressLine3;
                salesOrderDto.AddressLine4 = traderAddress.AddressLine4;
                salesOrderDto.Contact = traderAddress.ContactName;
                salesOrderDto.DeliveryPostcode = traderAddress.PostCode;
                salesOrderDto.City = traderAddress.City;
                salesOrderDto.County = traderAddress.County;
                salesOrderDto.Country = traderAddress.Country;
            }
            else
            {
                // The document delivery address also supplies contact details and tax fields. The
                // tax rate gets a percent suffix in the same way as in PopulateTaxItems.
                salesOrderDto.UseInvoiceAddress = "N";
                var salesOrderDocDeliveryAddress = sopOrder.SOPDocDelAddress;
                salesOrderDto.AddressLine1 = salesOrderDocDeliveryAddress.AddressLine1;
                salesOrderDto.PostalName = salesOrderDocDeliveryAddress.PostalName;
                salesOrderDto.AddressLine2 = salesOrderDocDeliveryAddress.AddressLine2;
                salesOrderDto.AddressLine3 = salesOrderDocDeliveryAddress.AddressLine3;
                salesOrderDto.AddressLine4 = salesOrderDocDeliveryAddress.AddressLine4;
                salesOrderDto.DeliveryPostcode = salesOrderDocDeliveryAddress.PostCode;
                salesOrderDto.Contact = salesOrderDocDeliveryAddress.Contact;
                salesOrderDto.Telephone = salesOrderDocDeliveryAddress.TelephoneNo;
                salesOrderDto.Fax = salesOrderDocDeliveryAddress.FaxNo;
                salesOrderDto.Email = salesOrderDocDeliveryAddress.EmailAddress;
                salesOrderDto.TaxNumber = salesOrderDocDeliveryAddress.TaxNo;
                salesOrderDto.TaxCode = salesOrderDocDeliveryAddress.TaxCode.Name;
                salesOrderDto.TaxRate = salesOrderDocDeliveryAddress.TaxCode.Rate + "%";
                salesOrderDto.TaxCodeShort = (short)salesOrderDocDeliveryAddress.TaxCode.Code;
                salesOrderDto.CountryCode = salesOrderDocDeliveryAddress.CountryCode.Code;

                salesOrderDto.City = salesOrderDocDeliveryAddress.City;
                salesOrderDto.County = salesOrderDocDeliveryAddress.County;
                salesOrderDto.Country = salesOrderDocDeliveryAddress.Country;
            }

            salesOrderDto.SettlementDays = sopOrder.SettlementDiscountDays;
            salesOrderDto.SettlementDiscount = sopOrder.SettlementDiscPercent;
            salesOrderDto.OrderDiscountSurchargeDiscount = sopOrder.DocumentDiscountPercent;
            salesOrderDto.OrderDiscountSurchargeType = Enum.GetName(typeof(DiscountOrSurchargeTypeEnum), sopOrder.DiscountOrSurchargeType);
            // Removing the "EnumDiscountOrSurchargeType" prefix turns a member name of the form
            // EnumDiscountOrSurchargeTypeX into X.
            salesOrderDto.OrderDiscountSurchargeType = salesOrderDto.OrderDiscountSurchargeType.Replace("EnumDiscountOrSurchargeType", string.Empty);
            // Name and DocumentCreatedBy both end up holding the user recorded as the document's
            // creator.
            salesOrderDto.Name = sopOrder.DocumentCreatedBy;
            salesOrderDto.DocumentCreatedBy = salesOrderDto.Name;
            salesOrderDto.OrderPriority = sopOrder.Priority;
            salesOrderDto.AnalysisCodesDTO.AnalysisCode1 = sopOrder.AnalysisCode1;
            salesOrderDto.AnalysisCodesDTO.AnalysisCode2 = sopOrder.AnalysisCode2;
            salesOrderDto.AnalysisCodesDTO.AnalysisCode3 = sopOrder.AnalysisCode3;
            salesOrderDto.AnalysisCodesDTO.AnalysisCode4 = sopOrder.AnalysisCode4;
            salesOrderDto.AnalysisCodesDTO.AnalysisCode5 = sopOrder.AnalysisCode5;
            salesOrderDto.AnalysisCodesDTO.AnalysisCode6 = sopOrder.AnalysisCode6;
            salesOrderDto.AnalysisCodesDTO.AnalysisCode7 = sopOrder.AnalysisCode7;
            salesOrderDto.AnalysisCodesDTO.AnalysisCode8 = sopOrder.AnalysisCode8;
            salesOrderDto.AnalysisCodesDTO.AnalysisCode9 = sopOrder.AnalysisCode9;
            salesOrderDto.AnalysisCodesDTO.AnalysisCode10 = sopOrder.AnalysisCode10;
            salesOrderDto.AnalysisCodesDTO.AnalysisCode11 = sopOrder.AnalysisCode11;
            salesOrderDto.AnalysisCodesDTO.AnalysisCode12 = sopOrder.AnalysisCode12;
            salesOrderDto.AnalysisCodesDTO.AnalysisCode13 = sopOrder.AnalysisCode13;
            salesOrderDto.AnalysisCodesDTO.AnalysisCode14 = sopOrder.AnalysisCode14;
            salesOrderDto.AnalysisCodesDTO.AnalysisCode15 = sopOrder.AnalysisCode15;
            salesOrderDto.AnalysisCodesDTO.AnalysisCode16 = sopOrder.AnalysisCode16;
            salesOrderDto.AnalysisCodesDTO.AnalysisCode17 = sopOrder.AnalysisCode17;
            salesOrderDto.AnalysisCodesDTO.AnalysisCode18 = sopOrder.AnalysisCode18;
            salesOrderDto.AnalysisCodesDTO.AnalysisCode19 = sopOrder.AnalysisCode19;
            salesOrderDto.AnalysisCodesDTO.AnalysisCode20 = sopOrder.AnalysisCode20;
        }

        /// <summary>
        /// Maps payment-with-order details. When the document has no payment with order, only
        /// RecordPaymentWithOrder is set ("N") and the other payment fields keep their previous
        /// values.
        /// </summary>
        protected virtual void PopulatePaymentOrder(SOPOrderReturn sopOrder, SalesOrderDTOBase salesOrderDto)
        {
            if (!sopOrder.PaymentWithOrder)
            {
                salesOrderDto.RecordPaymentWithOrder = "N";
                return;
            }

            salesOrderDto.RecordPaymentWithOrder = "Y";
            // FullPayment is "Y" only for the full payment type, and PaymentWithOrder reflects
            // whether the invoice is paid immediately. PaymentMethod is dereferenced, so it must
            // be present whenever payment with order is set.
            salesOrderDto.FullPayment = sopOrder.PaymentType == SOPOrderPaymentTypeEnum.FullPayment ? "Y" : "N";
            salesOrderDto.PaymentWithOrder = sopOrder.InvoicePaymentImmediately ? "Y" : "N";
            salesOrderDto.Payment = sopOrder.PaymentValue;
            salesOrderDto.PaymentMethod = sopOrder.PaymentMethod.Name;
            salesOrderDto.PaymentReference = sopOrder.PaymentReference;
        }
        
        /// <summary>
        /// Copies the picking list and despatch note comments from the line.
        /// </summary>
        private void PopulatePickingListAndDespatchNote(SOPOrderReturnLine sopOrderReturnLine, OrderFreeTextDTO salesOrderFreeTextDto)
        {
            salesOrderFreeTextDto.PickingList = sopOrderReturnLine.PickingListComment;
            salesOrderFreeTextDto.DespatchNote = sopOrderReturnLine.DespatchNoteComment;
        }

        /// <summary>
        /// Sets unit price and cost as nullable decimals and the unit discount as text from
        /// ToString. It runs after the direct assignments in PopulateOrderLine, so these values
        /// replace the earlier ones.
        /// </summary>
        private void PopulateUnitPriceDiscount(SOPOrderReturnLine sopOrderReturnLine, SalesOrderItemDTO salesOrderFreeTextDto)
        {
            salesOrderFreeTextDto.UnitPrice = (decimal?)sopOrderReturnLine.UnitSellingPrice;
            salesOrderFreeTextDto.UnitCost = (decimal?)sopOrderReturnLine.CostPrice;
            salesOrderFreeTextDto.UnitDiscount = sopOrderReturnLine.UnitDiscountValue.ToString();
        }

        /// <summary>
        /// Each status enum is turned into text through EnumHelper.EnumToText; the ready flags are
        /// copied as they are.
        /// </summary>
        protected virtual void PopulateOrderStatus(SOPOrderReturn sopOrder, SalesOrderDTOBase salesOrder)
        {
            salesOrder.Allocated = EnumHelper.EnumToText(sopOrder.AllocatedStatus);
            salesOrder.ReadyForAlloc = sopOrder.ReadyForAllocation;
            salesOrder.Despatched = EnumHelper.EnumToText(sopOrder.DespatchReceiptStatus);
            salesOrder.ReadyForDespatch = sopOrder.ReadyForDespatchReceipt;
            salesOrder.Invoiced = EnumHelper.EnumToText(sopOrder.InvoiceCreditStatus);
            salesOrder.ReadyForInvoice = sopOrder.ReadyForInvoicePrint;
            salesOrder.Cancelled = EnumHelper.EnumToText(sopOrder.CancelledStatus);
        }

        /// <summary>
        /// Filter records by status
        /// </summary>
        /// <param name="orderStatusFetchEnum">The type of SOP order to return.</param>
        /// <param name="customerReference">The account reference code for the account to use to filter the list.</param>
        /// <param name="sopOrders">The type of SOP order to retrieve from (allows for Order items, quotes, Returns etc to be fetched).</param>
        /// <returns>The filtered records.</returns>
        public virtual PersistentObjectCollection FilterRecords(OrderStatusFetchEnum orderStatusFetchEnum, string customerReference, SOPOrderItemViews sopOrders = null)
        {
            // Uses the caller's view collection when one is supplied, so the same status and
            // account filtering serves quotes, returns and other item views. Otherwise it takes
            // the overridable default.
            var sopOrderCollection = sopOrders ?? this.GetViewsCollectionObject();

            // Add sort order to the query
            sopOrderCollection.Query.Sorts.Add(new Sort("DocumentNo", false));

            // Status values other than these three add no status filter, so every status is
            // returned.
            switch (orderStatusFetchEnum)
            {
                case OrderStatusFetchEnum.NotCompleted:
                    sopOrderCollection.Query.Filters.Add(new Filter("DocumentStatus", FilterOperator.NotEqual, DocumentStatusEnum.EnumDocumentStatusCompleted));
                    break;

                case OrderStatusFetchEnum.Completed:
                    // The second filter also excludes documents on hold, so the query needs both
                    // conditions to hold.
                    sopOrderCollection.Query.Filters.Add(new Filter("DocumentStatus", DocumentStatusEnum.EnumDocumentStatusCompleted));
                    sopOrderCollection.Query.Filters.Add(new Filter("DocumentStatus", FilterOperator.NotEqual, DocumentStatusEnum.EnumDocumentStatusOnHold));
                    break;

                case OrderStatusFetchEnum.Live:
                    sopOrderCollection.Query.Filters.Add(new Filter("DocumentStatus", DocumentStatusEnum.EnumDocumentStatusLive));
                    sopOrderCollection.Query.Filters.Add(new Filter("DocumentStatus", FilterOperator.NotEqual, DocumentStatusEnum.EnumDocumentStatusOnHold));
                    break;
            }

            // If we are searching on customer reference add the filter
            if (!string.IsNullOrWhiteSpace(customerReference))
            {
                // A null, empty or whitespace-only reference adds no account filter.
                sopOrderCollection.Query.Filters.Add(new Filter("AccountReference", customerReference));
            }

            // The query is built but not run here. The caller enumerates the returned collection,
            // which fetches the rows then. A caller-supplied collection is modified in place.
            return sopOrderCollection;
        }

        /// <summary>
        /// Default view collection for FilterRecords. Subclasses override it to browse other SOP
        /// document types.
        /// </summary>
        protected virtual SOPOrderItemViews GetViewsCollectionObject()
        {
            return new SOPOrderItems();
        }

        /// <param name="documentNo">The order number to retrieve</param>
        /// <returns>The requested quotation.</returns>
        public SOPQuote FindQuotation(string documentNo)
        {
            // Searches quotations by exact document number and returns the first match. The
            // collection itself is disposed when the using block ends.
            using (SOPQuotes sopQuotes = new SOPQuotes())
            {
                sopQuotes.Query.Filters.Add(new Filter("DocumentNo", documentNo));
                sopQuotes.Find();

                return sopQuotes.First;
            }
        }

        /// <summary>
        /// Lists a customer's delivery addresses as DTOs. The argument is matched against the
        /// customer's Reference field. An empty or null value, or a reference with no customer,
        /// throws a plain Exception with a message.
        /// </summary>
        public List<DeliveryAddressDTO> GetCustomerAddressesInternal(string customerName)
        {
            if (string.IsNullOrEmpty(customerName))
            {
                throw new Exception("Customer name required.");
            }

            var col = CustomersFactory.Factory.CreateNew();
            col.Query.Filters.Add(new Filter("Reference", customerName));

            var customer = col.First;
            if (customer == null)
            {
                throw new Exception("Invalid customer name.");
            }

            PersistentObjectCollection custAddresses = new CustDeliveryAddresses();
            // Addresses are selected by the customer's database key, taken from the customer found
            // above.
            custAddresses.Query.Filters.Add(new Filter("CustomerDbKey", FilterOperator.Equal, customer.PrimaryKey.GetDbKey()));
            custAddresses.Find();

            // The system settings are fetched once before the loop, and their segmented address
            // flag is copied into every address DTO.
            var systemUseTaxCode = SystemSettingFactory.Factory.Fetch();
            var delivAddresses = new List<DeliveryAddressDTO>();
            foreach (CustDeliveryAddress address in custAddresses)
            {
                var deliveryAddDTO = new DeliveryAddressDTO()
                {
                    PostalName = address.PostalName,
                    Description = address.Description,
                    AddressLine1 = address.AddressLine1,
                    AddressLine2 = address.AddressLine2,
                    AddressLine3 = address.AddressLine3,
                    AddressLine4 = address.AddressLine4,
                    City = address.City,
                    Country = address.AddressCountryCode.Name,
                    AddressCountryCode = address.AddressCountryCode.Code,
                    County = address.County,
                    DeliveryPostcode = address.PostCode,
                    Email = address.EmailAddress,
                    Telephone = address.TelephoneNo,
                    Fax = address.FaxNo,
                    Contact = address.Contact,
                    TaxNumber = address.TaxNo,
                    TaxCode = address.TaxCode.Name,
                    TaxCodeShort = address.TaxCode.Code,
                    CountryCode = address.CountryCode.Code,
                    UseSegmentedAddresses = systemUseTaxCode.UseSegmentedAddress,
                };

                delivAddresses.Add(deliveryAddDTO);
            }

            return delivAddresses;
        }

        /// <param name="methodName">The name of the payment method to return.</param>
        /// <returns>The payment method.</returns>
        public SOPPaymentMethod FindPaymentMethod(string methodName)
        {
            // The payment method collection is built with the SOP ledger's card processing
            // setting, then filtered by exact method name; the first match is returned.
            var col = new SOPPaymentMethods(SOPLedgerFactory.Factory.Fetch().Setting.UseCardProcessing);
            col.Query.Filters.Add(new Filter("Name", methodName));
            return col.First;
        }

        public SOPConfirmationIntentEnum FindConfirmationValue(string name)
        {
            // Parsing ignores case. When the name matches no member, or is null, TryParse leaves
            // result at the enum's default value, and that value is returned.
            Enum.TryParse<SOPConfirmationIntentEnum>(name, true, out var result);
            return result;
        }

        /// <summary>
        /// Picks the lookup from the DTO's runtime type. InvoiceDTO is tested first and also passes
        /// its document type, then returns, then quotations. Any other DTO is looked up as a sales
        /// order.
        /// </summary>
        public SOPOrderReturn FindSageObject(SalesOrderDTOBase salesOrderDTOBase)
        {
            if (salesOrderDTOBase is InvoiceDTO invoiceDTO)
            {
                return this.FindSalesInvoice(salesOrderDTOBase.DocumentNo, invoiceDTO.DocumentType);
            }
            else if (salesOrderDTOBase is ReturnDTO)
            {
                return this.FindSalesReturn(salesOrderDTOBase.DocumentNo);
            }
            else if (salesOrderDTOBase is QuotationDTO)
            {
                return this.FindQuotation(salesOrderDTOBase.DocumentNo);
            }

            return this.FindSalesOrder(salesOrderDTOBase.DocumentNo);
        }

        /// <param name="documentNo">The order number to retrieve</param>
        /// <returns>The requested order.</returns>
        public SOPOrder FindSalesOrder(string documentNo)
        {
            // Searches sales orders by exact document number and returns the first match,
            // disposing the collection when the block ends.
            using (SOPOrders sopOrders = new SOPOrders())
            {
                sopOrders.Query.Filters.Add(new Filter("DocumentNo", documentNo));
                sopOrders.Find();

                return sopOrders.First;
            }
        }

        /// <param name="documentNo">The order number to retrieve</param>
        /// <returns>The requested return.</returns>
        public SOPOrderReturn FindSalesReturn(string documentNo)
        {
            // Searches returns by exact document number and returns the first match as the common
            // SOPOrderReturn type.
            var sopOrders = new SOPReturns();
            sopOrders.Query.Filters.Add(new Filter("DocumentNo", documentNo));
            sopOrders.Find();
            return sopOrders.First;
        }

        /// <param name="documentNo">The order number to retrieve</param>
        protected SOPInvoiceCredit GetInvoice(string documentNo, string documentType)
        {
            // Selects invoice or credit note rows by document number and type.
            var invoiceColllection = new SOPInvoiceCredits();
            invoiceColllection.Query.Filters.Add(new Filter("DocumentNo", documentNo));
            // The comparison is exact and case-sensitive. Only "Invoice" selects invoices, and any
            // other value, null included, selects credit notes.
            if (documentType == "Invoice")
            {
                invoiceColllection.Query.Filters.Add(new Filter("SOPInvoiceCreditTypeID", SOPInvoiceCreditTypeEnum.EnumSOPInvoiceCreditTypeInvoice));
            }
            else
            {
                invoiceColllection.Query.Filters.Add(new Filter("SOPInvoiceCreditTypeID", SOPInvoiceCreditTypeEnum.EnumSOPInvoiceCreditTypeCreditNote));
            }

            return invoiceColllection.First;
        }

        /// <summary>
        /// Finds an invoice order or credit note returnx
        /// </summary>
        /// <param name="documentNo">the invoice order</param>
        public SOPOrderReturn FindSalesInvoice(string documentNo, string documentType)
        {
            // Returns the full document behind an invoice or credit note. The invoice/credit row
            // is found first, then its SOPOrderReturnDbKey is used to fetch the matching credit
            // note return or invoice order. Returns null when no row matches or the type is
            // neither of the two.
            var invoiceOrder = this.GetInvoice(documentNo, documentType);
            if (invoiceOrder == null)
            {
                return null;
            }

            if (invoiceOrder.InvoiceCreditType == SOPInvoiceCreditTypeEnum.EnumSOPInvoiceCreditTypeCreditNote)
            {
                return SOPCreditNoteReturn.FetchCreditNoteReturn(invoiceOrder.SOPOrderReturnDbKey);
            }
            else if (invoiceOrder.InvoiceCreditType == SOPInvoiceCreditTypeEnum.EnumSOPInvoiceCreditTypeInvoice)
            {
                return SOPInvoiceOrder.FetchInvoiceOrder(invoiceOrder.SOPOrderReturnDbKey);
            }

            return null;
        }

        private PCCostRevenueTransactionViews GetProjectAnalysisDetails(PostedSalesAccountEntry postedEntry)
        {
            var projectCoordinator = PCProjectEnquiryCoordinatorFactory.Factory.CreateNew();
            var projectAnalysisDetail = projectCoordinator.GetCostRevenueTransactionsViewsForFinancialEnquiries(postedEntry.URN);
            if (!projectAnalysisDetail.IsEmpty)
            {
                return projectAnalysisDetail;
            }

            return null;
        }

        /// <summary>
        /// Not implemented here, as in the VB SalesOrderSDAOBase; the server APIs list layouts
        /// through their own GetPrintLayouts(DocumentTypeEnum).
        /// </summary>
        public virtual List<string> GetPrintLayouts()
        {
            throw new NotImplementedException();
        }

        /// <summary>
        /// Returns one row per matching sales order view, each row an object list in the order of
        /// the requested field names. Filters come from the data arguments. The rows are read in
        /// pages of 1000, and reading stops early if the cancellation token fires.
        /// </summary>
        public List<object> OrdersByFieldsAsObjects(BrowseGetDataArgs dataArgs)
        {
            var result = new List<object>();
            var orders = new global::Sage.MMS.View.Data.SOP.SalesOrderViews();
            var fields = (from f in new global::Sage.MMS.View.Data.SOP.SalesOrderView().Fields
                          where dataArgs.GetTheseFields.Contains(f.Name)
                          select f).ToList();

            // One query column is added per requested field name, so only those columns are
            // fetched.
            foreach (var f in dataArgs.GetTheseFields)
            {
                orders.Query.Columns.Add(new Column(f));
            }

            // Add sort to the collection
            orders.Query.Sorts.Add(new Sort("DocumentNo", false));

            // Add any other filters we are looking to filter the dataset with
            if (dataArgs.GetTheseCodes != null)               
            {
                // When specific document numbers are given, only those documents are returned.
                var inFilter = InFilter.CreateNew("DocumentNo", InOperator.In, dataArgs.GetTheseCodes.ToArray());
                orders.Query.Filters.Add(inFilter);
            }

            // Order-specific arguments add an account filter (when one is given), a document type
            // filter and a status filter. The status filters follow the same rules as
            // FilterRecords but use the view's DocumentStatusID column.
            if (dataArgs is SalesOrderDataServiceArgs salesOrderDataArgs)
            {
                if (!string.IsNullOrWhiteSpace(salesOrderDataArgs.AccountName))
                {
                    orders.Query.Filters.Add(new Filter("CustomerAccountNumber", salesOrderDataArgs.AccountName));
                }

                orders.Query.Filters.Add(new Filter("DocumentTypeID", salesOrderDataArgs.SalesOrderDocumentType));

                switch (salesOrderDataArgs.OrderStatus)
                {
                    case OrderStatusFetchEnum.NotCompleted:
                        orders.Query.Filters.Add(new Filter("DocumentStatusID", FilterOperator.NotEqual, DocumentStatusEnum.EnumDocumentStatusCompleted));
                        break;

                    case OrderStatusFetchEnum.Completed:
                        orders.Query.Filters.Add(new Filter("DocumentStatusID", DocumentStatusEnum.EnumDocumentStatusCompleted));
                        orders.Query.Filters.Add(new Filter("DocumentStatusID", FilterOperator.NotEqual, DocumentStatusEnum.EnumDocumentStatusOnHold));
                        break;

                    case OrderStatusFetchEnum.Live:
                        orders.Query.Filters.Add(new Filter("DocumentStatusID", DocumentStatusEnum.EnumDocumentStatusLive));
                        orders.Query.Filters.Add(new Filter("DocumentStatusID", FilterOperator.NotEqual, DocumentStatusEnum.EnumDocumentStatusOnHold));
                        break;
                }

                // The opportunity filter applies only to a quotation browse with no explicit
                // document numbers and an OpportunityID of zero or more. UseConnector chooses
                // between the CRMReference and ExternalReference columns, as GetSalesQuotes does.
                if (dataArgs.GetTheseCodes == null && salesOrderDataArgs.SalesOrderDocumentType == SalesOrderTypeEnum.Quotation)
                {
                    if (dataArgs is QuotationsDataServiceArgs quotesDataArgs &&
                        quotesDataArgs.OpportunityID >= 0)
                    {
                        if (quotesDataArgs.UseConnector)
                        {
                            orders.Query.Filters.Add(new Filter("CRMReference", quotesDataArgs.OpportunityID));
                        }
                        else
                        {
                            orders.Query.Filters.Add(new Filter("ExternalReference", quotesDataArgs.OpportunityID));
                        }
                    }
                }
            }

            // Ensure we dont pull back any blank document nos.
            int pageSize = 1000;
            // A document number greater than the empty string excludes blank numbers. The same
            // filter object is passed to the paging operation below.
            var noDocumentNoFilter = new Filter("DocumentNo", FilterOperator.GreaterThan, string.Empty);
            orders.Query.Filters.Add(noDocumentNoFilter);

            // The variable is declared separately because the callback refers to it. A lambda
            // cannot read a local inside that local's own initializer, and the assignment has
            // completed before Evaluate starts calling back.
            LargeDataSetEnumerableOperation operation = null;

            // LargeDataSetEnumerableOperation simply takes care of the pagination using keyset.
            operation = LargeDataSetEnumerableOperation.Op(orders, noDocumentNoFilter, view => ((global::Sage.MMS.View.Data.SOP.SalesOrderView)view).DocumentNo, pageSize, view =>
            {
                // On cancellation the operation is told to stop and the arguments record it, but
                // the row in hand is still added below.
                if (dataArgs.Token.IsCancellationRequested)
                {
                    // PaginationOperation will stop during the next MoveNext() call.
                    operation.Cancel = true;
                    dataArgs.WasCancelled = true;
                }

                // Each view is turned into a row holding the requested fields in request order.
                result.Add(this.CreateResultSet(view, dataArgs.GetTheseFields, dataArgs));
                return 0;
            });

            operation.Evaluate();
            return result;
        }

        /// <summary>
        /// Builds one result row from a view. Each view field whose name is in the requested list
        /// is placed at that name's position through MappingFunction; unrequested fields are
        /// ignored. The view is disposed once its values are copied.
        /// </summary>
        private List<object> CreateResultSet(object view, List<string> fields, BrowseGetDataArgs dataArgs)
        {
            var moView = (MetaDataObject)view;
            // The row has one more slot than the requested field count. For the fields DocumentNo
            // and CustomerAccountNumber there are three slots: values go to 0 and 1, and slot 2 is
            // never written here, so it stays null.
            var resultSet = new object[fields.Count + 1];
            foreach (var fld in (ArrayHashtable<Field>)moView.Fields)
            {
                // Names are compared exactly, with null treated as an empty string. If a name is
                // requested twice, FindIndex returns its first position only, so the later
                // position stays null.
                var index = fields.FindIndex(new Predicate<string>(p => ((p ?? "") == (fld.Name ?? ""))));
                if (index >= 0)
                {
                    resultSet[index] = this.MappingFunction(fld, moView);
                }
            }

            moView.Dispose();

            return resultSet.ToList();
        }

        /// <summary>
        /// Loads the full order for each requested document number in order. getSageOrderFunc maps
        /// each number to its Sage document. Sage objects are not preserved, so each is disposed
        /// after mapping. The token is checked before every document; on cancellation the orders
        /// read so far are returned and WasCancelled is set.
        /// </summary>
        protected virtual List<OrderDTO> GetOrders<TOrder, TDetail>(OrderDataServiceArgs dataArgs, Func<string, SOPOrderReturn> getSageOrderFunc)
            where TOrder : SalesOrderDTOBase, new()
            where TDetail : SalesOrderItemDTO, new()
        {
            var order = 1;
            List<OrderDTO> customersAndSuppliers = new List<OrderDTO>();
            foreach (object objDocumentNo in dataArgs.GetTheseCodes)
            {
                if (dataArgs.Token.IsCancellationRequested)
                {
                    dataArgs.WasCancelled = true;
                    break;
                }

                // The lookup result goes straight into GetOrder, so a number that finds nothing
                // reaches the null check below.
                var salesOrder = this.GetOrder<TOrder, TDetail>(getSageOrderFunc(Conversions.ToString(objDocumentNo)), false, dataArgs.HeaderOnly);
                if (salesOrder == null)
                {
                    // One unreadable number throws and ends the whole call, so no partial list is
                    // returned in that case.
                    throw new Exception(string.Format("Error reading order number in list {0}", objDocumentNo));
                }

                customersAndSuppliers.Add(salesOrder);
                order++;
            }

            return customersAndSuppliers;
        }

        /// <summary>
        /// Reports the full name of the Sage SOPOrderReturn type as the entity class handled here.
        /// </summary>
        protected override string GetEntityClassName
        {
            get
            {
                return typeof(SOPOrderReturn).FullName;
            }
        }

        /// <summary>
        /// Returns header-only quotation DTOs whose opportunity reference matches opportunityId.
        /// The status filter comes from FilterRecords run over quotation items. Lines are not read,
        /// and no download events are published.
        /// </summary>
        public List<QuotationDTO> GetSalesQuotes(OrderStatusFetchEnum salesOrderStatusFetchEnum, int opportunityId, bool useConnector)
        {
            var retVal = new List<QuotationDTO>();
            // A null customer reference means FilterRecords adds no account filter.
            var quotes = this.FilterRecords(salesOrderStatusFetchEnum, null, new SOPQuoteItems());
            if (useConnector)
            {
                quotes.Query.Filters.Add(new Filter("CRMReference", opportunityId));
            }
            else
            {
                quotes.Query.Filters.Add(new Filter("ExternalReference", opportunityId));
            }

            foreach (SOPQuoteItem quoteItem in quotes)
            {
                var quote = quoteItem.Quote;
                // The cast holds because PopulateOrder returns the same QuotationDTO instance it
                // was given.
                var dto = (QuotationDTO)this.PopulateOrder(quote, new QuotationDTO());
                retVal.Add(dto);
            }

            return retVal;
        }

        /// <summary>
        /// Maps one quotation either as a sales order DTO or as a quotation DTO, with matching line
        /// DTO types. An unknown document number throws. Unlike GetOrder, no download events are
        /// published and the Sage objects are not attached to the DTOs.
        /// </summary>
        private SalesOrderDTOBase GetSalesQuote(string documentNo, bool headerOnly, bool asSalesOrder, bool useConnector)
        {
            SalesOrderDTOBase salesQuote;
            if (asSalesOrder)
            {
                salesQuote = new SalesOrderDTO();
            }
            else
            {
                salesQuote = new QuotationDTO();
            }

            using (var col = new SOPQuotes())
            {
                col.Query.Filters.Add(new Filter("DocumentNo", documentNo));
                col.Find();

                var quote = col.First;
                if (quote == null)
                {
                    throw new Exception("Invalid document number:" + documentNo);
                }

                var so = this.PopulateOrder(quote, salesQuote);

                object guidValue;
                if (useConnector)
                {
                    // The opportunity value is read from the CRMReference or ExternalReference
                    // field, depending on useConnector.
                    guidValue = quote.Fields["CRMReference"].Value;
                }
                else
                {
                    guidValue = quote.Fields["ExternalReference"].Value;
                }

                // OpportunityID is added to the custom values only when the field holds a
                // non-blank value.
                if (guidValue != null && !string.IsNullOrWhiteSpace(Conversions.ToString(guidValue)))
                {
                    so.CustomValues.Add("OpportunityID", guidValue);
                }

                if (!headerOnly)
                {
                    // Each line is mapped before AddChild, so line numbers run 1, 2, 3 in Lines
                    // order.
                    foreach (SOPOrderReturnLine l in (PersistentObjectCollection)quote.Lines)
                    {
                        SalesOrderItemDTO itemDTO;
                        if (asSalesOrder)
                        {
                            itemDTO = new SalesOrderItemDTO();
                        }
                        else
                        {
                            itemDTO = new QuotationItemDTO();
                        }

                        so.Children.AddChild(this.PopulateOrderLine(so, l, itemDTO));
                    }
                }

                return so;
            }
        }

        /// <summary>
        /// Loads one quotation per requested document number in order. The token is checked before
        /// each one; on cancellation the quotations read so far are returned and WasCancelled is
        /// set. Any unknown number throws from GetSalesQuote and ends the call.
        /// </summary>
        public List<OrderDTO> GetSalesQuotes(QuotationsDataServiceArgs dataArgs, bool asSalesOrders)
        {
            var order = 1;
            List<OrderDTO> retVal = new List<OrderDTO>();
            foreach (object objDocumentNo in dataArgs.GetTheseCodes)
            {
                if (dataArgs.Token.IsCancellationRequested)
                {
                    dataArgs.WasCancelled = true;
                    break;
                }

                retVal.Add((OrderDTO)this.GetSalesQuote(Conversions.ToString(objDocumentNo), dataArgs.HeaderOnly, asSalesOrders, dataArgs.UseConnector));
                order++;
            }

            return retVal;
        }

        /// <summary>
        /// Removes the lines flagged IsDeleted from a sales document, then recalculates and saves
        /// it. Flagged lines are matched to Sage lines by their 1-based LineNumber. Lines that Sage
        /// refuses to remove are left in place without raising an error.
        /// </summary>
        public void DeleteItemLines(SalesOrderDTOBase orderDTOBase)
        {
            // A Sage object kept on the DTO, for example by GetOrder with preserveSageObj, is
            // reused. Otherwise the document is found again by its type and number.
            var sopOrder = orderDTOBase.SageObject == null ? this.FindSageObject(orderDTOBase) : (SOPOrderReturn)orderDTOBase.SageObject;

            if (sopOrder == null)
            {
                throw new Exception("Invalid document number or order is not live.");
            }

            var line2BeRemoved = new List<int>();
            // A flagged item must have a LineNumber value; Value on an empty number throws
            // InvalidOperationException.
            foreach (SalesOrderItemDTO item in orderDTOBase.Children)
            {
                if (item.IsDeleted)
                {
                    line2BeRemoved.Add(item.LineNumber.Value);
                }
            }

            var sb = new System.Text.StringBuilder();
            var orderLines2Delete = new List<SOPOrderReturnLine>();
            // All numbers are resolved to line objects before any removal starts, so every number
            // is matched against the line order as it stood when the request arrived. A number
            // above the line count throws, and nothing has been removed at that point.
            foreach (int lineNumber in line2BeRemoved)
            {
                if (lineNumber > sopOrder.Lines.Count)
                {
                    throw new Exception(string.Format("Line number '{0}' does not exist in the order.", lineNumber));
                }

                var line = sopOrder.Lines[lineNumber - 1];
                orderLines2Delete.Add(line);
            }

            foreach (SOPOrderReturnLine line in orderLines2Delete)
            {
                // Each attempt first deletes the line's invoice/credit lines, then removes the
                // line. When an exception listed here as a warning occurs, it is recorded in
                // AllowableWarnings against the line or its document, and the loop tries again.
                // The other exceptions end the attempt and leave the line in place.
                while (true)
                {
                    try
                    {
                        for (int i = 0; i < line.InvoiceCreditLines.Count; i++)
                        {
                            line.InvoiceCreditLines[i].Delete();
                        }

                        line.RemoveLine(true);
                        break;
                    }
                    catch (Ex20471Exception)
                    {
                        AllowableWarnings.Add(line, typeof(Ex20471Exception));
                    }
                    catch (Ex21350Exception)
                    {
                        AllowableWarnings.Add(line.SOPOrderReturn, typeof(Ex21350Exception));
                    }
                    catch (Ex21369Exception)
                    {
                        AllowableWarnings.Add(line.SOPOrderReturn, typeof(Ex21369Exception));
                    }
                    catch (LineHasAllocatedStockException)
                    {
                        AllowableWarnings.Add(line, typeof(LineHasAllocatedStockException));
                    }
                    catch (LineHasBeenFullyDespatchedException)
                    {
                        // Despatched or received lines, in full or in part, are skipped without an
                        // error, and the remaining lines are still processed.
                        break;
                    }
                    catch (LineHasBeenPartiallyDespatchedException)
                    {
                        break;
                    }
                    catch (LineHasBeenFullyReceivedException)
                    {
                        break;
                    }
                    catch (LineHasBeenPartiallyReceivedException)
                    {
                        break;
                    }
                    catch (Ex20284Exception)
                    {
                        // For this exception the warning is recorded and the removal is tried once
                        // more directly, outside the retry loop.
                        AllowableWarnings.Add(line, typeof(Ex20284Exception));
                        line.RemoveLine(true);
                        break;
                    }
                    catch (Ex20337Exception)
                    {
                        break;
                    }
                    catch (Ex20293Exception)
                    {
                        break;
                    }
                    catch (Ex20380Exception)
                    {
                        break;
                    }
                    catch (PriceAndDiscountHaveManualValuesException)
                    {
                        break;
                    }
                    catch (Ex20470Exception)
                    {
                        break;
                    }
                    catch (Ex20469Exception)
                    {
                        break;
                    }
                    catch (Ex20499Exception)
                    {
                        break;
                    }
                    catch (Ex20242Exception)
                    {
                        break;
                    }
                    catch (SageAccountingException)
                    {
                        // Any remaining SageAccountingException that reaches this clause also
                        // skips the line silently.
                        break;
                    }
                }
            }

            // Totals are recalculated after all removals and before saving, so the stored values
            // reflect the remaining lines.
            sopOrder.CalculateValues();
            sopOrder.Update();
        }

        /// <param name="objectToValidate">The invoice.</param>
        public void DeleteInvoiceLines(SalesOrderDTOBase objectToValidate)
        {
            // The cast requires an InvoiceDTO; any other DTO type throws InvalidCastException. The
            // document is always fetched again by number and type, so any SageObject kept on the
            // DTO is ignored here.
            var invDto = (InvoiceDTO)objectToValidate;
            var sopOrder = this.FindSalesInvoice(invDto.DocumentNo, invDto.DocumentType);

            if (sopOrder == null)
            {
                throw new Exception("Invalid document number or order is not live.");
            }

            var lineNumbersToDelete = new List<int>();
            foreach (SalesOrderItemDTO item in objectToValidate.Children)
            {
                if (item.IsDeleted)
                {
                    lineNumbersToDelete.Add(item.LineNumber.Value);
                }
            }

            var orderLinesToDelete = new List<SOPOrderReturnLine>();
            var invoiceCreditLines = new List<global::Sage.Accounting.PersistentSOPInvoiceCreditLine>();
            var sb = new System.Text.StringBuilder();
            // FindSalesInvoice returns a credit-note type for credit notes, not an invoice order:
            // invoice is then null and no invoice-credit lines are collected.
            SOPInvoiceOrder invoice = sopOrder as SOPInvoiceOrder;
            foreach (int lineNumber in lineNumbersToDelete)
            {
                if (lineNumber > sopOrder.Lines.Count)
                {
                    throw new Exception(string.Format("Line number '{0}' does not exist in the order.", lineNumber));
                }

                var line = sopOrder.Lines[lineNumber - 1];
                // Lines that cannot be deleted are collected into one message rather than stopping
                // at the first. Nothing is removed until every flagged number has been checked.
                if (!line.IsLineDeletable)
                {
                    sb.Append(string.Format("Cannot delete Line number:{0} Item Description:{1}.", lineNumber, line.ItemDescription));
                }

                orderLinesToDelete.Add(line);

                if (invoice != null)
                    invoiceCreditLines.Add(invoice.SOPInvoiceCreditLines[lineNumber - 1]);
            }

            // When any line cannot be deleted, one exception lists all of them and the document is
            // left unchanged.
            if (!string.IsNullOrWhiteSpace(sb.ToString()))
            {
                throw new Exception(sb.ToString());
            }

            if (!string.IsNullOrWhiteSpace(sb.ToString()))
            {
                throw new Exception(sb.ToString());
            }

            // Removal follows the same retry and skip rules as DeleteItemLines, with warnings
            // recorded in AllowableWarnings before another attempt.
            foreach (var line in orderLinesToDelete)
            {
                while (true)
                {
                    try
                    {
                        for (int i = 0; i < line.InvoiceCreditLines.Count; i++)
                        {
                            line.InvoiceCreditLines[i].Delete();
                        }

                        line.RemoveLine(true);
                        break;
                    }
                    catch (Ex20471Exception)
                    {
                        AllowableWarnings.Add(line, typeof(Ex20471Exception));
                    }
                    catch (Ex21350Exception)
                    {
                        AllowableWarnings.Add(line.SOPOrderReturn, typeof(Ex21350Exception));
                    }
                    catch (Ex21369Exception)
                    {
                        AllowableWarnings.Add(line.SOPOrderReturn, typeof(Ex21369Exception));
                    }
                    catch (LineHasAllocatedStockException)
                    {
                        AllowableWarnings.Add(line, typeof(LineHasAllocatedStockException));
                    }
                    catch (LineHasBeenFullyDespatchedException)
                    {
                        break;
                    }
                    catch (LineHasBeenPartiallyDespatchedException)
                    {
                        break;
                    }
                    catch (LineHasBeenFullyReceivedException)
                    {
                        break;
                    }
                    catch (LineHasBeenPartiallyReceivedException)
                    {
                        break;
                    }
                    catch (Ex20284Exception)
                    {
                        AllowableWarnings.Add(line, typeof(Ex20284Exception));
                        line.RemoveLine(true);
                        break;
                    }
                    catch (Ex20337Exception)
                    {
                        break;
                    }
                    catch (Ex20293Exception)
                    {
                        break;
                    }
                    catch (Ex20380Exception)
                    {
                        break;
                    }
                    catch (PriceAndDiscountHaveManualValuesException)
                    {
                        break;
                    }
                    catch (Ex20470Exception)
                    {
                        break;
                    }
                    catch (Ex20469Exception)
                    {
                        break;
                    }
                    catch (Ex20499Exception)
                    {
                        break;
                    }
                    catch (Ex20242Exception)
                    {
                        break;
                    }
                    catch (SageAccountingException)
                    {
                        break;
                    }
                }
            }

            // Totals are recalculated after all removals and before saving.
            sopOrder.CalculateValues();
            sopOrder.Update();
        }

        /// <summary>
        /// Returns the SOP settings from the company-level cache, keyed by the sales order module
        /// name and "SOPSetting". GetSOPSettingInternal is passed as the loader. The fromCache flag
        /// is filled by the cache manager but not used.
        /// </summary>
        public SOPSetting GetSOPSetting(ICacheManager cacheManager)
        {
            var fromCache = false;
            return (SOPSetting)cacheManager.GetCacheItem(CacheLevel.CompanyLevel, ModuleTypeEnum.SalesOrder.ToString(), "SOPSetting", this.GetSOPSettingInternal, ref fromCache);
        }

        private SOPSetting GetSOPSettingInternal(string cacheKey)
        {
            // Loader for the cache: it creates a new SOP ledger and returns its settings. The
            // cache key argument is not used.
            return SOPLedger.CreateNew().Setting;
        }
    }
}
