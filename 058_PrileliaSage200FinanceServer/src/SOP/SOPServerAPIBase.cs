/*
 * Provides the shared server logic for sales order processing, generic over the data access type
 * it is given. A batch DTO's children are first run through one shared validator group, one order
 * at a time. When nothing fails, they are written to Sage inside a single in-memory rollback
 * transaction: lines are posted, then the header, then lines are moved into the requested order.
 * Every path ends in CleanUp, which discards unsaved Sage objects, releases locks and clears each
 * order's SageObject. Price calculation reuses the same validation but confirms objects that are
 * always discarded afterwards. Most public entry points call RegisterInstancesAndReset first, and
 * lookups are passed to the DAO.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Runtime.Serialization;
using Prilelia.API.Common;
using Prilelia.API.Common.Validation;
using Prilelia.DTO.Base;
using Prilelia.DTO.Base.Core;
using Prilelia.DTO.Base.Enums;
using Prilelia.Sage200.Server.Core;
using Prilelia.Sage200.Server.Types;
using Prilelia.Sage200.Finance.Types.SalesOrder;
using Sage.Accounting.Common;
using Prilelia.Sage200.Finance.Types.Browse;
using Prilelia.Sage200.Finance.Server.Types;
using Prilelia.Sage200.Finance.Server.Types.Stock;
using Prilelia.Sage200.Finance.Server.Types.SalesOrder.Detail;
using Prilelia.Sage200.Finance.Server.Types.SalesOrder.Header;
using Prilelia.Sage200.Finance.Server.OrderProcessing;
using Prilelia.Sage200.Finance.Server.Types.OrderProcessing.Detail;
using Prilelia.Sage200.Finance.Server.Types.OrderProcessing.Header;
using Prilelia.Sage200.Finance.Server.Types.SalesOrder;
using Prilelia.Sage200.Finance.Server.Quotation;
using Prilelia.Sage200.Finance.Server.SOP.Customisation;
using Prilelia.Sage200.Finance.Server.Stock;
using Prilelia.Sage200.Finance.Server.Validation.SOP.Order;
using Microsoft.VisualBasic.CompilerServices;
using static Sage.Accounting.Application;
using Sage.Accounting.Exceptions;
using Sage.Accounting.OrderProcessing;
using Sage.Accounting.SOP;
using Sage.Common.Data;
using Sage.ObjectStore;

namespace Prilelia.Sage200.Finance.Server.SOP
{
  [DataContract(IsReference = true)]
public abstract class SOPServerAPIBase<TISOPDAO> : OrderServerAPI, ISOPAPIBase where TISOPDAO: ISOPDAOBase
  {
    /// <summary>
    /// Checks line deletions for DeleteOrderItems. That method returns the same DTO, so any outcome
    /// is whatever this validator records on it.
    /// </summary>
    private readonly SOPDeleteLineValidator _sopDeleteLineValidator;
    /// <summary>
    /// Data access object of the concrete generic type. It loads orders, analysis codes, addresses
    /// and quotes.
    /// </summary>
    protected readonly TISOPDAO SOPDAO;
    protected readonly IOpportunityHelper OpportunityHelper;
    /// <summary>
    /// A single group shared by every order in a batch. ValidateSingleItem resets its message
    /// context before each order.
    /// </summary>
    public readonly DTOValidatorGroup SalesOrderValidatorGroup;
    /// <summary>
    /// Run on the save path only for orders whose status was not changed, or that are new.
    /// </summary>
    private readonly TraceableWarningValidator _traceableWarningValidator;

    /// <summary>
    /// Called once for each non-ignored child, with a 1-based position and a total that counts
    /// ignored children too. For three children where the second is ignored, the messages carry 1
    /// of 3 and 2 of 3.
    /// </summary>
    protected abstract string GetProgressMessage(SalesOrderDTOBase dto, int currentRecord, int totalOrders);

    public abstract bool PrintItems(List<string> documentNos, string useLayout);

    /// <summary>
    /// Copied onto the quotation service args before the DAO is asked for quotes.
    /// </summary>
    public bool UseConnector { get; set; }
    /// <summary>
    /// Used as the label in the save log line and written onto the batch during validation.
    /// </summary>
    protected virtual string OrderTypeDesc { get; } = "Order";

    /// <summary>
    /// Every dependency is required. The DAO is checked through an object cast because the generic
    /// parameter is only constrained to an interface and may not be a reference type.
    /// </summary>
    protected SOPServerAPIBase(IAPIServiceAggregate apiServiceAggregate, SOPDeleteLineValidator sopDeleteLineValidator, TISOPDAO salesOrderDAO, IOpportunityHelper opportunityHelper, DTOValidatorGroup salesOrderValidatorGroup, TraceableWarningValidator traceableWarningValidator, IStockSDAO stockSDAO, ITaxCodesAndTypesSDAO taxCodesAndTypesSDAO) : base(apiServiceAggregate, stockSDAO, taxCodesAndTypesSDAO)
    {
      this._sopDeleteLineValidator = sopDeleteLineValidator ?? throw new ArgumentNullException(nameof (sopDeleteLineValidator));
      TISOPDAO sopdao = salesOrderDAO;
      if ((object) sopdao == null)
        throw new ArgumentNullException(nameof (salesOrderDAO));
      this.SOPDAO = sopdao;
      this.OpportunityHelper = opportunityHelper ?? throw new ArgumentNullException(nameof (opportunityHelper));
      this.SalesOrderValidatorGroup = salesOrderValidatorGroup ?? throw new ArgumentNullException(nameof (salesOrderValidatorGroup));
      this._traceableWarningValidator = traceableWarningValidator ?? throw new ArgumentNullException(nameof (traceableWarningValidator));
    }

    /// <summary>
    /// Saves every non-ignored child of a validated batch inside one transaction. Only after the
    /// commit are the children flagged as saved and `saved` set. Any early return or exception
    /// leaves `saved` false, so the finally block cancels and discards the whole batch.
    /// </summary>
    public override MainBusinessDTO InternalSave(MainBusinessDTO batchDTO)
    {
      bool saved = false;
      try
      {
        // Validation cleanup is requested here, but in Save mode validation only cleans up on an
        // exception, so a batch with errors or unanswered warnings falls through untouched and is
        // discarded by the finally block. A warning answered on an earlier call stays on the list
        // of a batch sent again in process, marked as ignored.
        if (!this.SalesOrderInternalValidate(batchDTO, ValidationMode.Save, true).HasErrorsOrCancelledWarnings)
        {
          // All orders share this transaction. It is committed once, after the last child, so no
          // order is committed on its own.
          using (PersistentObjectTransaction objectTransaction = new PersistentObjectTransaction(RollbackStorageType.InMemory))
          {
            int count = batchDTO.Children.Count;
            int position = 1;
            foreach (SalesOrderDTOBase child in batchDTO.Children)
            {
              if (!child.IsIgnored)
              {
                SOPOrderReturn sageObject = (SOPOrderReturn) child.SageObject;
                this.EventPublisher.Publish(new ShowProgressEvent(this.GetProgressMessage(child, position, count)));
                ++position;
                // A declined start event cancels the batch here. This cleanup clears each
                // SageObject, so the second pass in finally finds nothing left to discard.
                if (!this.RaiseSaveStartEvent(this.CurrentModule, child))
                {
                  this.CleanUp(batchDTO.Children, true, true);
                  return batchDTO;
                }
                child.IsNew = sageObject.IsNew;
                // Marked saved only after the commit below, so a batch rolled back leaves none saved.
                child.IsSaved = false;
                // An existing order whose on-hold status changed has its header updated and skips
                // the traceability check. A new order, or one with no status change, must pass
                // that check.
                if (child.IsStatusChanged && !sageObject.IsNew)
                {
                  sageObject.Update();
                }
                else if (!this.CallTraceabilityValidator(child))
                {
                  saved = false;
                  return batchDTO;
                }
                this.InternalSaveSalesItem(sageObject, child);
                BusinessAPI.Logger.Info(this.LogMessage(this.OrderTypeDesc + ":" + sageObject.DocumentNo + " for account:" + sageObject.Customer.Reference + " created."));
                // The check compares the exact runtime type name, so types derived from
                // SalesOrderDTO do not get their customised data saved.
                if (child.GetType().Name == "SalesOrderDTO")
                  this.SaveCustomisedData((SalesOrderDTO) child);
                child.DocumentNo = sageObject.DocumentNo;
                // Each saved line takes back the net and tax Sage worked out, for the sheet.
                foreach (SalesOrderItemDTO salesOrderItemDTO in child.Children)
                {
                  if (salesOrderItemDTO.SageObject is SOPOrderReturnLine line)
                  {
                    salesOrderItemDTO.LineNet = line.LineTotalValue;
                    salesOrderItemDTO.LineTaxValue = line.LineTaxValue;
                  }
                }
                // Reordering is skipped only for a status-changed order whose IsOrderOnHold is not
                // false.
                if (!child.IsStatusChanged || child.IsOrderOnHold == false)
                {
                  bool linesMoved = false;
                  foreach (SalesOrderItemDTO salesOrderItemDTO in child.Children)
                  {
                    if (!salesOrderItemDTO.IsDeleted && !salesOrderItemDTO.IsIgnored)
                    {
                      // Finds where Sage currently holds the line so it can be compared with the
                      // requested 1-based LineSequenceNumber.
                      int currentIndex = ((Sage.ObjectStore.PersistentObjectCollection) sageObject.Lines).IndexOf((object) salesOrderItemDTO.SageObject);
                      if (currentIndex >= 0)
                      {
                        int? lineSequenceNumber = salesOrderItemDTO.LineSequenceNumber;
                        // A null or zero sequence, or a line already in place, is left alone. For
                        // example, sequence 3 with current index 0 gives Move(0, 2).
                        if (lineSequenceNumber.HasValue && lineSequenceNumber.Value > 0 && lineSequenceNumber.Value - 1 != currentIndex)
                        {
                          ((Sage.ObjectStore.PersistentObjectCollection) sageObject.Lines).Move(currentIndex, lineSequenceNumber.Value - 1);
                          linesMoved = true;
                        }
                      }
                    }
                  }
                  // The order is posted again only if at least one line moved.
                  if (linesMoved)
                    sageObject.Post();
                }
                this.RaiseSaveEndEvent(this.CurrentModule, child);
              }
            }
            objectTransaction.Commit();
            // Reached only after a successful commit, so IsSaved is never true for an order in a
            // rolled-back batch.
            foreach (SalesOrderDTOBase child in batchDTO.Children)
            {
              if (!child.IsIgnored)
                child.IsSaved = true;
            }
            saved = true;
          }
        }
        return batchDTO;
      }
      finally
      {
        if (batchDTO != null)
          this.CleanUp(batchDTO.Children, !saved, true);
      }
    }

    /// <summary>
    /// Only the first CustomerCode plugin object is considered per line; a standard line with
    /// plugin objects but no CustomerCode is skipped.
    /// </summary>
    private void SaveCustomisedData(SalesOrderDTO salesOrder)
    {
      foreach (SalesOrderItemDTO salesOrderItemDto in (List<SalesOrderItemDTO>) salesOrder.SalesOrderItemList)
      {
        if (salesOrderItemDto.LineType == LineType.StandardItem && salesOrderItemDto.PluginSageObjects != null && salesOrderItemDto.PluginSageObjects.Count != 0)
        {
          object obj = salesOrderItemDto.PluginSageObjects.FirstOrDefault(p => p is CustomerCode);
          if (obj == null)
            continue;
          // The existence of the custom table is checked again for every qualifying line. Without
          // the table, the customer stock code is not written.
          if (new SOPStandardCustomisationDAO().IsSOPLineCustStkTableExists())
          {
            new SOPLineCustStkCode()
            {
              CustStockCode = ((PersistentCustomerCode) obj).CustomerStockCode,
              SOPOrderLine = (SOPOrderReturnLine) salesOrderItemDto.SageObject
            }.Update();
          }
        }
      }
    }

    /// <summary>
    /// Virtual so derived APIs can replace or skip the traceability check used during save.
    /// </summary>
    protected virtual bool CallTraceabilityValidator(SalesOrderDTOBase item)
    {
      return this._traceableWarningValidator.Validate(item);
    }

    /// <summary>
    /// Posts lines before the header, then applies any on-hold change. The header post is chosen by
    /// exact runtime type, so only a plain SOPOrder, SOPQuote or SOPReturn gets posted.
    /// </summary>
    protected virtual void InternalSaveSalesItem(SOPOrderReturn sopOrder, SalesOrderDTOBase salesOrderDto)
    {
      try
      {
        this.SaveLines(sopOrder);
        if (sopOrder.GetType() == typeof (SOPOrder))
          ((SOPOrder) sopOrder).Post(true, true);
        if (sopOrder.GetType() == typeof (SOPQuote))
          ((SOPQuote) sopOrder).Post(true);
        if (sopOrder.GetType() == typeof (SOPReturn))
          ((SOPReturn) sopOrder).Post(true);
        // OnHold "Y" moves a live order to on hold, and "N" moves an on-hold order back to live.
        // Any other value leaves the status as it is, but Update still runs.
        if (salesOrderDto.IsStatusChanged)
        {
          if (salesOrderDto.OnHold.ToUpper() == "Y" && sopOrder.DocumentStatus == DocumentStatusEnum.EnumDocumentStatusLive)
            sopOrder.DocumentStatus = DocumentStatusEnum.EnumDocumentStatusOnHold;
          else if (salesOrderDto.OnHold.ToUpper() == "N" && sopOrder.DocumentStatus == DocumentStatusEnum.EnumDocumentStatusOnHold)
            sopOrder.DocumentStatus = DocumentStatusEnum.EnumDocumentStatusLive;
          sopOrder.Update();
        }
      }
      catch (CustomerHasExceededCreditLimitException)
      {
        salesOrderDto.IsOrderOnHold = true;
      }
    }

    /// <summary>
    /// Lines are posted according to their type. Standard and free-text lines receive the ledger's
    /// RecordCancelledOrdLines setting, and any other line type is skipped.
    /// </summary>
    protected void SaveLines(SOPOrderReturn sopOrder)
    {
      SOPSetting setting = sopOrder.SOPLedger.Setting;
      foreach (SOPOrderReturnLine line in (Sage.ObjectStore.PersistentObjectCollection) sopOrder.Lines)
      {
        switch (line.LineType)
        {
          case LineTypeEnum.EnumLineTypeStandard:
            ((SOPStandardItemLine) line).Post(setting.RecordCancelledOrdLines);
            continue;
          case LineTypeEnum.EnumLineTypeCharge:
            ((SOPAdditionalChargeLine) line).Post();
            continue;
          case LineTypeEnum.EnumLineTypeFreeText:
            ((SOPFreeTextLine) line).Post(setting.RecordCancelledOrdLines);
            continue;
          case LineTypeEnum.EnumLineTypeComment:
            ((SOPCommentLine) line).Post();
            continue;
          default:
            continue;
        }
      }
    }

    /// <summary>
    /// Applies CleanUpObject to every order in the batch, including ignored ones.
    /// </summary>
    private void CleanUp(System.Collections.IEnumerable salesOrders, bool cancelOrder, bool disposeLock)
    {
      foreach (SalesOrderDTOBase salesOrder in salesOrders)
        this.CleanUpObject(salesOrder, cancelOrder, disposeLock);
    }

    /// <summary>
    /// With cancelOrder set, allowable warnings are removed, new headers are discarded, line
    /// changes are dropped and plugin objects are disposed. In every case the lock is released when
    /// asked, and SageObject is set to null. Exceptions are swallowed so one failing order does not
    /// stop cleanup of the others.
    /// </summary>
    protected virtual void CleanUpObject(SalesOrderDTOBase salesOrder, bool cancelOrder, bool disposeLock)
    {
      if (salesOrder.SageObject == null)
        return;
      if (!(salesOrder.SageObject is SOPOrderReturn sageObject))
        return;
      try
      {
        if (cancelOrder)
        {
          AllowableWarnings.DeleteAll(salesOrder.SageObject);
          sageObject.IsDirty = false;
          if (sageObject.IsNew)
            sageObject.Discard();
          foreach (SalesOrderItemDTO child in salesOrder.Children)
          {
            if (child.SageObject != null)
            {
              AllowableWarnings.DeleteAll(child.SageObject);
              if (child.SageObject is SOPStandardItemLine standardItemLine)
              {
                // The traceable allocation adjustment carries its own allowed warning, which
                // DeleteAll on the line does not reach, so it is removed separately.
                if (AllowableWarnings.IsAllowed((object) standardItemLine.TraceableAllocationAdjustment, typeof (Ex20581Exception)))
                  AllowableWarnings.Delete((object) standardItemLine.TraceableAllocationAdjustment, typeof (Ex20581Exception));
                standardItemLine.IsDirty = false;
                standardItemLine.DiscardChanges();
                standardItemLine.Dispose();
              }
            }
            if (child.PluginSageObjects != null && child.PluginSageObjects.Count > 0)
            {
              for (int index = 0; index < child.PluginSageObjects.Count; ++index)
              {
                object pluginSageObject = child.PluginSageObjects[index];
                if (pluginSageObject != null && pluginSageObject is IDisposable)
                  ((IDisposable) pluginSageObject).Dispose();
              }
              // Clearing the list stops plugin objects that were already disposed from being used
              // or disposed again.
              child.PluginSageObjects.Clear();
            }
          }
          sageObject.Dispose();
        }
      }
      catch (Exception)
      {
      }
      // Reached for both cancelled and successful saves. After a commit the Sage object and lock
      // are still released, so a DTO never keeps a live Sage object after InternalSave.
      if (salesOrder.SageObject != null)
      {
        try
        {
          if (disposeLock && salesOrder.SageActiveLock != null)
            ((IDisposable) salesOrder.SageActiveLock).Dispose();
        }
        catch (Exception)
        {
        }
        sageObject.Dispose();
        salesOrder.SageObject = null;
      }
    }
    /// <summary>
    /// Returns false without validating when a start-event handler declines. The group message
    /// context is set again for each order so that messages carry that order's document number.
    /// </summary>
    protected bool ValidateSingleItem(SalesOrderDTOBase orderDto)
    {
      if (!this.RaiseValidationStartEvent(this.CurrentModule, orderDto))
        return false;
      this.SalesOrderValidatorGroup.GroupMessageID = "OrderBaseContext";
      this.SalesOrderValidatorGroup.GroupBaseParameters = new string[1]
      {
        orderDto.DocumentNo
      };
      bool val = this.SalesOrderValidatorGroup.Validate(orderDto);
      this.RaiseValidationEndEvent(this.CurrentModule, orderDto);
      return val;
    }

    /// <summary>
    /// Validates every child without stopping at the first failure, so all errors in the batch are
    /// gathered. On an exception, cleanup runs only when requested and when an order had already
    /// failed or the mode is not Save. In Save mode, an exception on the first order leaves cleanup
    /// to the caller's finally block.
    /// </summary>
    protected virtual MainBusinessDTO SalesOrderInternalValidate(
      MainBusinessDTO baseDto,
      ValidationMode validationMode,
      bool doCleanup)
    {
      this.SalesOrderValidatorGroup.ValidationMode = validationMode;
      bool allValid = true;
      try
      {
        ((SalesOrderBaseDTOBase) baseDto).OrderTypeDesc = this.OrderTypeDesc;
        this.SalesOrderValidatorGroup.ValidationMode = validationMode;
        foreach (object child in baseDto.Children)
        {
          if (!this.ValidateSingleItem((SalesOrderDTOBase) child))
            allValid = false;
        }
      }
      catch (Exception)
      {
        if (doCleanup && (!allValid || validationMode != ValidationMode.Save))
          this.CleanUp(baseDto.Children, true, true);
        throw;
      }
      return baseDto;
    }
    protected override MainBusinessDTO InternalValidate(
      MainBusinessDTO baseDto,
      ValidationMode validationMode)
    {
      // The base validation path always asks for cleanup on exception. The result is read from the
      // batch DTO itself.
      this.SalesOrderInternalValidate(baseDto, validationMode, true);
      return baseDto;
    }
    /// <summary>
    /// Each saved order is looked up again by DocumentNo, read fresh and passed to the back-to-back
    /// coordinator one at a time. It returns true even when the save reported errors, in which case
    /// nothing is generated.
    /// </summary>
    public override bool SaveAndGeneratorPO(IMainBusinessObject batchDTO)
    {
      if (!this.Save((MainBusinessDTO) batchDTO).HasErrorsOrCancelledWarnings)
      {
        foreach (SalesOrderDTOBase child in ((SalesOrderBaseDTOBase) batchDTO).Children)
        {
          SOPOrders sopOrders = new SOPOrders();
          ((Sage.ObjectStore.PersistentObjectCollection) sopOrders).Query.Filters.Add(new Filter("DocumentNo", (object) child.DocumentNo));
          ((Sage.ObjectStore.PersistentObjectCollection) sopOrders).Find();
          SOPOrder first = sopOrders.First;
          if (first == null)
            throw new Exception("Invalid order number:" + child.DocumentNo);
          SOPBackToBackCoordinator backToBackCoordinator = new SOPBackToBackCoordinator();
          ((Sage.ObjectStore.PersistentObject) first).Read();
          backToBackCoordinator.SOPOrdersForGeneration.Add(first);
          backToBackCoordinator.GenerateOrders();
        }
      }
      return true;
    }

    /// <summary>
    /// Uses the Sage object attached during validation when there is one. Otherwise the order is
    /// loaded by document number.
    /// </summary>
    public virtual SOPOrderReturn GetSageObjectForCalculatePrices(
      OrderDTO dto)
    {
      return dto.SageObject != null ? (SOPOrderReturn) dto.SageObject : this.SOPDAO.FindSalesOrder(dto.DocumentNo);
    }

    /// <summary>
    /// Assumes a SOPOrder. Derived APIs for other document types override this.
    /// </summary>
    public virtual void ConfirmForCalculatePrices(SOPOrderReturn salesOrder)
    {
      ((SOPOrder) salesOrder).Confirm(true, true);
    }

    /// <summary>
    /// Attaches every line object to its header, allows two Sage warnings and confirms so that Sage
    /// works out prices. The computed values are then copied back onto the line DTOs. Each line DTO
    /// is cast to both OrderStandardItemDTO and OrderFreeTextDTO.
    /// </summary>
    public virtual SalesOrderBaseDTOBase CalculatePricesOnly(
      SalesOrderBaseDTOBase batchDTO)
    {
      foreach (SalesOrderDTOBase child in batchDTO.Children)
      {
        SOPOrderReturn sopOrderReturn = this.GetSageObjectForCalculatePrices(child);
        foreach (SalesOrderItemDTO salesOrderItemDto in child.Children)
        {
          SOPOrderReturnLine sageObject = (SOPOrderReturnLine) salesOrderItemDto.SageObject;
          ((Sage.ObjectStore.PersistentObjectCollection) sopOrderReturn.Lines).Add((object) sageObject);
        }
        // These warnings are allowed so they do not interrupt the confirm that works out prices.
        AllowableWarnings.Add((object) sopOrderReturn, typeof (Ex20235Exception));
        AllowableWarnings.Add((object) sopOrderReturn, typeof (Ex20301Exception));
        this.ConfirmForCalculatePrices(sopOrderReturn);
        foreach (SalesOrderItemDTO salesOrderItemDto in child.Children)
        {
          SOPOrderReturnLine sageObject = (SOPOrderReturnLine) salesOrderItemDto.SageObject;
          ((OrderStandardItemDTO) salesOrderItemDto).LineTaxValue = sageObject.LineTaxValue;
          ((OrderStandardItemDTO) salesOrderItemDto).LineNet = sageObject.LineTotalValue;
          ((OrderStandardItemDTO) salesOrderItemDto).LineGross = sageObject.LineTotalValue + sageObject.LineTaxValue;
          ((OrderFreeTextDTO) salesOrderItemDto).UnitDiscount = Conversions.ToString(
            !string.IsNullOrWhiteSpace(((OrderFreeTextDTO) salesOrderItemDto).UnitDiscount) && ((OrderFreeTextDTO) salesOrderItemDto).UnitDiscount.EndsWith("%") ? 
              (object) ((OrderFreeTextDTO) salesOrderItemDto).UnitDiscount : (object)sageObject.UnitDiscountValue);
          ((OrderFreeTextDTO) salesOrderItemDto).UnitCost = sageObject.CostPrice;
          ((OrderFreeTextDTO) salesOrderItemDto).UnitPrice = sageObject.UnitSellingPrice;
          ((OrderFreeTextDTO) salesOrderItemDto).Unit = sageObject.SellingUnitDescription;
          ((OrderFreeTextDTO) salesOrderItemDto).SellingPriceUnit = sageObject.PricingUnitDescription;
          ((OrderStandardItemDTO) salesOrderItemDto).SellingUnitWeight = sageObject.SellingUnitWeight;
        }
      }
      return batchDTO;
    }
    /// <summary>
    /// Validates in Calculate mode without cleanup and calculates only when no errors were found.
    /// The finally block always cancels and discards every Sage object, so a calculation never
    /// leaves changes behind.
    /// </summary>
    public override MainBusinessDTO CalculatePrices(MainBusinessDTO batchDTO)
    {
      try
      {
        this.RegisterInstancesAndReset();
        SalesOrderBaseDTOBase baseDto = (SalesOrderBaseDTOBase) batchDTO;
        // Missing lines are not deleted and all warnings are ignored, so a price calculation
        // cannot change lines or stop on warnings.
        baseDto.DeleteAllMissingLines = false;
        ((MainBusinessDTO) baseDto).IgnoreAllWarnings = true;
        ((BusinessDTO) baseDto).IgnoreWarnings.Add(new WarningMessageDTO()
        {
          MessageId = "ExistingOrderWithoutLineNumbers",
          IgnoreById = true
        });
        if (this.SalesOrderInternalValidate(baseDto, ValidationMode.Calculate, false).ErrorList.Count == 0)
          baseDto = this.CalculatePricesOnly(baseDto);
        this.MapMessagesInBatch(baseDto);
        return baseDto;
      }
      finally
      {
        this.CleanUp(batchDTO.Children, true, true);
      }
    }
    public override OrderDTO DeleteOrderItems(OrderDTO dto)
    {
      this.RegisterInstancesAndReset();
      // Deleting lines needs amend rights. Without them, validation never runs.
      if (!this.ModuleAccessCheck.CanAmend())
        throw new Sage200AccessException("You cannot delete lines from sales order..");
      this._sopDeleteLineValidator.Validate(dto);
      return dto;
    }
    public override List<StockBrowseDTO> GetAdditionalCharges()
    {
      this.RegisterInstancesAndReset();
      // Every SOPAdditionalCharge is returned as a code and name pair, with no filter.
      return Enumerable.ToList<StockBrowseDTO>(Enumerable.Select<SOPAdditionalCharge, StockBrowseDTO>(Enumerable.Cast<SOPAdditionalCharge>((System.Collections.IEnumerable) new SOPAdditionalCharges()), 
        (Func<SOPAdditionalCharge, StockBrowseDTO>) (c => new StockBrowseDTO(c.Code, c.Name))));
    }
    public override AnalysisCodeDto GetAnalysisCodes(int analysisCodeIndex)
    {
      this.RegisterInstancesAndReset();
      return this.SOPDAO.GetAnalysisCodes(analysisCodeIndex);
    }
    public override List<CodeAndNameDTO> GetConfirmations()
    {
      this.RegisterInstancesAndReset();
      List<CodeAndNameDTO> confirmations;
      ISOPDAOBase sopdao = (ISOPDAOBase) this.SOPDAO;
      // The list is built from the confirmation enum. Only the three codes below are given new
      // display names, and any other code keeps the name produced by the DAO helper.
      confirmations = sopdao.CreateCodeAndNameListFromEnum<SOPConfirmationIntentEnum>(string.Empty, string.Empty);
      foreach (CodeAndNameDTO codeAndNameDto in confirmations)
      {
        string code = codeAndNameDto.Code;
        if (code != null)
        {
          switch (code)
          {
            case "ConfirmOnDespatch":
              codeAndNameDto.Name = "Confirm With Goods Despatched/Received";
              break;
            case "Confirm":
              codeAndNameDto.Name = "Confirm as Service/Free Text";
              break;
            case "NoConfirmation":
              codeAndNameDto.Name = "Confirmation Not Required";
              break;
          }
        }
      }
      return confirmations;
    }

    public override List<DeliveryAddressDTO> GetAccountAddresses(
      string customerName)
    {
      this.RegisterInstancesAndReset();
      return this.SOPDAO.GetCustomerAddresses(customerName);
    }
    
    /// <summary>
    /// Returns layout names for one document type, leaving out two fixed layout version values.
    /// </summary>
    protected List<string> GetPrintLayouts(Prilelia.Sage200.Finance.Types.DocumentTypeEnum documentType)
    {
      List<string> stringList = new List<string>();
      SYSDocumentLayoutVersions versions = new SYSDocumentLayoutVersions();
      ((Sage.ObjectStore.PersistentObjectCollection) versions).Query.Filters.Add(new Filter("SYSDocumentTypeID", FilterOperator.Equal, (object) documentType));
      ((Sage.ObjectStore.PersistentObjectCollection) versions).Query.Filters.Add(new Filter("SYSDocumentLayoutVersion", FilterOperator.NotEqual, (object) 3066));
      ((Sage.ObjectStore.PersistentObjectCollection) versions).Query.Filters.Add(new Filter("SYSDocumentLayoutVersion", FilterOperator.NotEqual, (object) 3067));
      foreach (SYSDocumentLayoutVersion documentLayoutVersion in (Sage.ObjectStore.PersistentObjectCollection) versions)
        stringList.Add(documentLayoutVersion.Name);
      return stringList;
    }

    public override List<OrderDTO> GetOrdersByDocumentNumbers(
      List<string> documentNos)
    {
      // Wraps the numbers in order service args and uses the shared main-entity lookup.
      return this.GetMainEntityByDocumentNumbers(new OrderDataServiceArgs((IEnumerable<string>) documentNos));
    }
    /// <param name="dataArgs">parameters to allow us to iterate over document numbers</param>
    public List<OrderDTO> GetQuotationsByDocumentNumbers(OrderDataServiceArgs dataArgs)
    {
      this.RegisterInstancesAndReset();
      // A null code list returns null before the access check runs.
      if (dataArgs.GetTheseCodes == null)
        return null;
      // The `as` cast gives null for args that are not quotation args. The explicit-check variant
      // below throws instead.
      QuotationsDataServiceArgs serviceArgs = dataArgs as QuotationsDataServiceArgs;
      if (!this.ModuleAccessCheck.CanEnquire())
        throw new Sage200AccessException("You cannot view quotations..");
      serviceArgs.UseConnector = this.UseConnector;
      return ((ISOPDAOBase) this.SOPDAO).GetSalesQuotes((QuotationsDataServiceArgs) dataArgs, false);
    }

    /// <param name="dataArgs">parameters to allow us to iterate over document numbers</param>
    public List<OrderDTO> GetQuotationsAsSalesOrdersByDocumentNumbers(OrderDataServiceArgs dataArgs)
    {
      // Differs from GetQuotationsByDocumentNumbers only in checking the args type explicitly and
      // passing true to GetSalesQuotes.
      this.RegisterInstancesAndReset();
      if (dataArgs.GetTheseCodes == null)
        return null;
      if (!(dataArgs is QuotationsDataServiceArgs serviceArgs))
        throw new Exception("Invalid type dataArgs passed to GetQuotationsAsSalesOrdersByDocumentNumbers");
      if (!this.ModuleAccessCheck.CanEnquire())
        throw new Sage200AccessException("You cannot view quotations..");
      serviceArgs.UseConnector = this.UseConnector;
      return ((ISOPDAOBase) this.SOPDAO).GetSalesQuotes(serviceArgs, true);
    }
  }
}
