/*
 * Serves stock transfer requests for Sage 200: saving a batch of transfers, validating it,
 * releasing the Sage objects held by each transfer, answering lookups of warehouses, bins, stock
 * items and transfer details, and printing stock item reports. Save and validate both need amend
 * access from the module access check. Save runs validation first, posts through the transfer DAO
 * only when validation passes, and runs cleanup in every outcome. Lookups go straight to the
 * injected DAOs. Printing uses an injected printing service when one was given; otherwise it loads
 * the stock items and drives ReportHelper with criteria built here.
 */
using System;
using System.Linq;
using System.Runtime.Serialization;
using Prilelia.API.Common;
using Prilelia.API.Common.Licence;
using Prilelia.API.Common.Validation;
using Prilelia.API.Types.Interfaces;
using Prilelia.DTO.Base;
using Prilelia.DTO.Base.Enums;
using Prilelia.Sage200.Finance.Server.Helper;
using Prilelia.Sage200.Finance.Server.Stock;
using Prilelia.Sage200.Finance.Server.StockTransfer;
using Prilelia.Sage200.Finance.Server.Types;
using Prilelia.Sage200.Finance.Server.Types.StockTransfer;
using Prilelia.Sage200.Finance.Types;
using Prilelia.Sage200.Server.Core;
using Prilelia.Sage200.Server.Types;
using Prilelia.Sage200.StockTransfers.Server.Validation;
using Prilelia.Sage200.Types;
using Prilelia.Sage200.Types.Interfaces;
using Sage.Accounting.Stock;
using Sage.ObjectStore;
using Sage.Accounting.Reporting;
using System.Collections.Generic;

namespace Prilelia.Sage200.StockTransfers.Server
{
    [DataContract]
    public class StockTransfersAPIServer : S200BusinessAPI, IStockTransfersAPI
    {
        private readonly IWarehouseDAO _warehouseDAO;
        private readonly IBinDAO _binDAO;
        private readonly IStockItemDAO _stockItemDAO;
        private readonly IStockTransferDAO _stockTransferDAO;
        private readonly IDTOValidatorGroup _transferValidatorGroup;
        private readonly IStockSDAO _stockSDAO;
        private readonly IPrintingService _printingService;

        /// <summary>
        /// Every dependency except printingService is required, and a null one throws
        /// ArgumentNullException at construction. printingService may stay null, which sends
        /// PrintItems down the ReportHelper path.
        /// </summary>
        public StockTransfersAPIServer(IAPIServiceAggregate apiServiceAggregate,
            IWarehouseDAO warehouseDAO,
            IBinDAO binDAO, IStockItemDAO stockItemDAO,
            IStockTransferDAO stockTransferDAO,
            IDTOValidatorGroup transferValidatorGroup,
            IStockSDAO stockSDAO,
            IPrintingService printingService=null)
            : base(apiServiceAggregate)
        {
            _warehouseDAO = warehouseDAO ?? throw new ArgumentNullException(nameof(warehouseDAO));
            _binDAO = binDAO ?? throw new ArgumentNullException(nameof(binDAO));
            _stockItemDAO = stockItemDAO ?? throw new ArgumentNullException(nameof(stockItemDAO));
            _stockTransferDAO = stockTransferDAO ?? throw new ArgumentNullException(nameof(stockTransferDAO));
            _transferValidatorGroup = transferValidatorGroup ?? throw new ArgumentNullException(nameof(transferValidatorGroup));
            _stockSDAO = stockSDAO ?? throw new ArgumentNullException(nameof(stockSDAO));
            _printingService = printingService;
        }
        /// <summary>
        /// PrintItems also passes this value to the printing service so it knows which module's
        /// report to produce.
        /// </summary>
        protected override ModuleTypeEnum CurrentModule => ModuleTypeEnum.StockTransfers;

        /// <summary>
        /// Hands both licence classes below to the base factory, which turns them into the licence
        /// service for this module.
        /// </summary>
        protected override LicenceService LicenceServiceFactory()
        {
            return InternalLicenceServiceFactory<StockTransfersExLicence, StockTransfersLicence>();
        }

        public override MainBusinessDTO InternalSave(MainBusinessDTO businessDto)
        {
            // The access check comes before the cast and before any validation, so a user without
            // the right gets an exception and the DTO is left untouched.
            if (!ModuleAccessCheck.CanAmend())
            {
                throw new Sage200AccessException("You do not have access to the Transfer Stock feature in Sage.");
            }

            // The cast throws InvalidCastException for any DTO that is not a StockTransferBaseDTO;
            // the finally below does not cover it.
            var dto = (StockTransferBaseDTO)businessDto;

            try
            {
                // The transfers are posted only when validation leaves no errors or unanswered
                // warnings (a warning answered on an earlier call stays on the list of a batch sent
                // again in process, marked as ignored); otherwise the DTO is returned with its
                // error list and nothing is saved or logged.
                if (!InternalValidate(dto, ValidationMode.Save).HasErrorsOrCancelledWarnings)
                {
                    _stockTransferDAO.SaveStockTransfers((StockTransferBaseDTO)businessDto);

                    // One log line is written per transfer, and only after SaveStockTransfers
                    // returned without throwing.
                    foreach (var transfer in ((StockTransferBaseDTO)businessDto).StockTransferList)
                    {
                        BusinessAPI.Logger.Info(LogMessage($"Stock {transfer.StockCode} transfer from location : {transfer.StockLocation.Warehouse} to location : {transfer.TransferredTo.Warehouse} has been completed."));
                    }
                }

            }
            finally
            {
                // Runs whether the batch was saved, skipped for validation messages, or an
                // exception came from validation or saving.
                CleanUp(dto, false);
            }

            // The same object comes back, so a caller reads any validation messages from the DTO
            // it sent.
            return businessDto;
        }

        protected override MainBusinessDTO InternalValidate(MainBusinessDTO batchDTO, ValidationMode validationMode)
        {
            if (!ModuleAccessCheck.CanAmend())
            {
                throw new Sage200AccessException("You do not have access to the Transfer Stock feature in Sage.");
            }

            // The validator group writes its messages into the DTO itself, which is why the same
            // object is returned rather than a result.
            _transferValidatorGroup.Validate(batchDTO);
            return batchDTO;
        }

        /// <summary>
        /// Each child must be a StockTransferDTO. The foreach casts it outside the try, so any
        /// other child type throws InvalidCastException.
        /// </summary>
        protected override void InternalCleanUp(MainBusinessDTO mainBusinessDTO, bool disposeLock)
        {
            foreach (StockTransferDTO stockTransferDTO in mainBusinessDTO.Children)
            {
                try
                {
                    if (stockTransferDTO.SageObject != null)
                    {
                        // A LocationMovementTransfer has its pending changes discarded before it
                        // is disposed, so nothing half-made is left behind.
                        if (stockTransferDTO.SageObject is LocationMovementTransfer locMoveTransfer)
                        {
                            locMoveTransfer.DiscardChanges();
                        }

                        ((IDisposable)stockTransferDTO.SageObject).Dispose();
                        // Clearing the reference means a later cleanup of the same DTO skips this
                        // transfer.
                        stockTransferDTO.SageObject = null;
                    }
                }
                catch (Exception)
                { }
            }
        }

        /// <summary>
        /// This and the lookups below only pass their arguments to a DAO and return its result
        /// unchanged.
        /// </summary>
        public List<WarehouseBrowseDTO> GetWarehouses(string stockCode)
        {
            return _warehouseDAO.Warehouses(stockCode);
        }

        public List<WarehouseBrowseDTO> GetWarehouses()
        {
            return _warehouseDAO.Warehouses();
        }

        public WarehouseBrowseDTO FindWarehouse(string stockCode, string warehouseName)
        {
            return _warehouseDAO.Find(stockCode, warehouseName);
        }

        public List<BinBrowseDTO> GetBins(string warehouseName, string stockCode)
        {
            return _binDAO.GetBins(warehouseName, stockCode);
        }

        public List<StockItemBrowseDTO> GetStockItems(string fromWarehouse, string fromBin, string toWarehouse, string toBin)
        {
            return _stockItemDAO.GetStockItems(fromWarehouse, fromBin, toWarehouse, toBin);
        }

        public string GetStockUnit(long stockItemPrimaryKey)
        {
            return _stockItemDAO.GetStockUnit(stockItemPrimaryKey);
        }

        public TraceableType GetTraceableType(string stockCode)
        {
            return _stockItemDAO.GetTraceableType(stockCode);
        }

        public List<StockTransferDetailDTO> GetDetails(string stockCode, string warehouse, string bin)
        {
            return _stockTransferDAO.GetDetails(stockCode, warehouse, bin);
        }

        public List<PersistentObject> GetData(List<string> codes)
        {
            // RegisterInstancesAndReset is called before any stock item is fetched.
            RegisterInstancesAndReset();

            List<PersistentObject> results = new List<PersistentObject>();

            // Gives one result per code, in the order of codes, whatever GetStockItem returns for
            // it. A null list throws NullReferenceException.
            codes.ForEach(c =>
            {
                results.Add(_stockSDAO.GetStockItem(c));
            });

            return results;
        }

        public bool PrintItems(StockTransferPrintingCriteria printingCriteria, string useLayout)
        {
            // With no criteria or no codes, nothing is printed and false is returned without
            // touching either printing path.
            if (printingCriteria?.Codes == null || printingCriteria.Codes.Count == 0)
            {
                return false;
            }

            if (_printingService != null)
            {
                return _printingService.PrintReport(CurrentModule, printingCriteria, useLayout);
            }

            // The Sage items are widened to object to match what ReportHelper.PrintItems takes.
            List<object> sageItems = GetData(printingCriteria.Codes).Cast<object>().ToList();

            ReportHelper helper = new ReportHelper();
            // The callback fills the report's criteria. Item codes select the stock items, every
            // listed criterion is added blank, and then the warehouse and bin criteria are filled
            // in only when the caller gave values.
            return helper.PrintItems(sageItems, useLayout, (criteria, items) =>
            {
                Criterion criterion = criteria.Add();
                criterion.Name = "StockItemCode";
                List<object> values = new List<object>();
                // Each item is cast to StockItem, so the list must hold only stock items, as
                // GetData returns.
                foreach (StockItem item in items)
                {
                    values.Add(item.Code);
                }
                criterion.Values = values.ToArray();

                List<string> noValueCriteria = new List<string>(new[]
                {
                    "StockItemStatus",
                    "SearchValueID_1",
                    "SearchValueID_2",
                    "SearchValueID_3",
                    "StockItemAnalysisCode1",
                    "StockItemAnalysisCode2",
                    "StockItemAnalysisCode3",
                    "StockItemAnalysisCode4",
                    "StockItemAnalysisCode5",
                    "ProductGroupCode",
                    "TransactionDate",
                    "TransactionHistoryTransactionTypeID",
                    "WarehouseName",
                    "BinName",
                    "Allocations",
                    "SourceAreaReference",
                    "Stock_Tran_Analysis_1",
                    "Stock_Tran_Analysis_2",
                    "Stock_Tran_Analysis_3"
                });
                
                helper.AddBlankCriterion(criteria, noValueCriteria);

                if (printingCriteria?.Warehouses?.Count > 0)
                {
                    // The criterion is found by name among those already in the collection. If
                    // none matches, the warehouse filter is dropped without error.
                    criterion = criteria.Where(c => c.Name == "WarehouseName").FirstOrDefault();
                    if (criterion != null)
                    {
                        criterion.Values = printingCriteria.Warehouses.ToArray();
                    }
                }

                if (printingCriteria?.Bins?.Count > 0)
                {
                    // Same lookup as for warehouses. With no BinName criterion present, the bin
                    // filter is ignored.
                    criterion = criteria.Where(c => c.Name == "BinName").FirstOrDefault();
                    if (criterion != null)
                    {
                        criterion.Values = printingCriteria.Bins.ToArray();
                    }
                }
            });
        }
    }

    public class StockTransfersExLicence : LicenceService
    {
        public StockTransfersExLicence()
            : base()
        {
        }

        public override string EnterpriseProductCode
        {
            get { return "ES200STTENPR"; }
        }

        public override string ProductCode
        {
            get { return "ES200STTSTPR"; }
        }
    }

    public class StockTransfersLicence : LicenceService
    {
        public StockTransfersLicence()
            : base()
        {
        }

        public override string EnterpriseProductCode
        {
            get { return "ES200STTSTPR"; }
        }

        public override string ProductCode
        {
            get { return "ES200STTENPR"; }
        }
    }
}
