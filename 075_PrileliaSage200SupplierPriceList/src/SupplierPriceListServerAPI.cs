/*
 * Serves supplier price lists: lookups and fetches pass straight to the price list SDAO, saves run
 * the save validator group and then write the changed Sage lines, and deletes run the delete
 * validator group inside a transaction. The save validators attach a Sage object to each price
 * list and line, which PriceListSupplierValidator sets; InternalSave relies on those objects and
 * clears them afterwards. Each operation that touches Sage data first calls
 * RegisterInstancesAndReset, and deletes check the licence and the delete right before any work.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Runtime.Serialization;
using Prilelia.API.Common.Licence;
using Prilelia.API.Common.Validation;
using Prilelia.DTO.Base;
using Prilelia.DTO.Base.Enums;
using Prilelia.Sage200.Finance.Server.PurchaseLedger;
using Prilelia.Sage200.Finance.Server.Types;
using Prilelia.Sage200.Finance.Server.Types.PriceList;
using Prilelia.Sage200.Finance.Types.PriceList;
using Prilelia.Sage200.Server.Core;
using Prilelia.Sage200.SupplierPriceList.Server.Validation;
using Sage.Accounting.Stock;
using Sage.ObjectStore;

namespace Prilelia.Sage200.SupplierPriceList.Server
{
    /// <summary>
    /// Downloads, saves and deletes the price list lines (stock item suppliers) of suppliers.
    /// </summary>
    [DataContract]
    public class SupplierPriceListServerAPI : S200BusinessAPI, ISupplierPriceListAPI
    {
        private readonly ISupplierPriceListSDAO _supplierPriceListSDAO;
        private readonly ISupplierDAO _supplierDAO;
        /// <summary>
        /// Used only by InternalValidate; its ValidationMode is set just before each run, since the
        /// same group serves every validation of this API instance.
        /// </summary>
        private readonly SupplierPriceListValidatorGroup _validatorGroup;
        /// <summary>
        /// Used only by Delete; its validator acts on an ItemToDelete, not on a price list DTO.
        /// </summary>
        private readonly DeleteValidatorGroup _deleteValidatorGroup;

        public SupplierPriceListServerAPI(IAPIServiceAggregate apiServiceAggregate, ISupplierPriceListSDAO supplierPriceListSDAO,
            ISupplierDAO supplierDAO, SupplierPriceListValidatorGroup validatorGroup, DeleteValidatorGroup deleteValidatorGroup)
            : base(apiServiceAggregate)
        {
            _supplierPriceListSDAO = supplierPriceListSDAO ?? throw new ArgumentNullException(nameof(supplierPriceListSDAO));
            _supplierDAO = supplierDAO ?? throw new ArgumentNullException(nameof(supplierDAO));
            _validatorGroup = validatorGroup ?? throw new ArgumentNullException(nameof(validatorGroup));
            _deleteValidatorGroup = deleteValidatorGroup ?? throw new ArgumentNullException(nameof(deleteValidatorGroup));
        }

        protected override ModuleTypeEnum CurrentModule => ModuleTypeEnum.SupplierPriceList;

        protected override LicenceService LicenceServiceFactory()
        {
            return InternalLicenceServiceFactory<SupplierPriceListExLicence, SupplierPriceListLicence>();
        }

        public List<CodeAndNameDTO> GetPriceSource()
        {
            return _supplierPriceListSDAO.GetPriceSource();
        }

        public List<CodeAndNameDTO> GetLeadTimeUnits()
        {
            return _supplierPriceListSDAO.GetLeadTimeUnits();
        }

        public SupplierPriceListDTO GetSupplierStockItems(SupplierStockItemsFetchDTO supplierStockItemsFetchDTO)
        {
            RegisterInstancesAndReset();
            return _supplierPriceListSDAO.GetSupplierStockItem(supplierStockItemsFetchDTO);
        }

        public List<SupplierPriceListDTO> GetSupplierStockItems(List<SupplierStockItemsFetchDTO> suppliersStockItemsFetchDTO)
        {
            RegisterInstancesAndReset();
            return _supplierPriceListSDAO.GetSupplierStockItems(suppliersStockItemsFetchDTO);
        }

        /// <summary>
        /// The active suppliers, for picking the one whose price list lines are deleted.
        /// </summary>
        public List<SupplierBrowseDTO> GetSuppliers()
        {
            return _supplierDAO.GetSuppliers(true);
        }

        /// <summary>
        /// The module has no report of its own, so nothing is printed.
        /// </summary>
        public bool PrintItems(List<string> items, string useLayout)
        {
            return false;
        }

        /// <summary>
        /// Deletes the supplier's lines for the given stock codes in one transaction; when any line
        /// cannot be deleted nothing is, and the reasons are returned in the request's ErrorList.
        /// </summary>
        public bool Delete(SupplierStockItemsFetchDTO supplierStockItemsFetchDTO)
        {
            // DeleteAllCodes is left null, so only the listed stock codes are named; only each
            // entry's StockCode is carried over.
            var itemToDelete = new ItemToDelete
            {
                Supplier = supplierStockItemsFetchDTO.AccountReference,
                Codes = supplierStockItemsFetchDTO.StockOrSupplierStockCodes.Select(c => c.StockCode).ToList()
            };
            // The licence is checked first and then the delete right, both before the transaction
            // opens, so a refusal leaves nothing to undo.
            CheckValidLicence(itemToDelete, 5, 5);
            RegisterInstancesAndReset();
            if (!ModuleAccessCheck.CanDelete())
            {
                throw new Exception("Not allowed to delete supplier price list lines");
            }

            using (var transaction = new PersistentObjectTransaction())
            {
                // Commit is reached only when every validator passes; on false the transaction is
                // disposed without Commit and control falls to the error mapping below.
                if (_deleteValidatorGroup.Validate(itemToDelete))
                {
                    transaction.Commit();
                    return true;
                }
            }

            // The errors sit on the local ItemToDelete, so they are copied onto the caller's
            // request, which is the caller's only way to see them.
            MapMessagesInBatch(itemToDelete);
            supplierStockItemsFetchDTO.ErrorList.AddRange(itemToDelete.ErrorList);
            return false;
        }

        protected override MainBusinessDTO InternalValidate(MainBusinessDTO batchDTO, ValidationMode validationMode)
        {
            RegisterInstancesAndReset();
            _validatorGroup.ValidationMode = validationMode;
            // Callers judge the outcome from batchDTO's ErrorList, which InternalSave checks,
            // rather than from a return value.
            _validatorGroup.Validate(batchDTO);
            return batchDTO;
        }

        /// <summary>
        /// Nothing is written when any line fails validation; otherwise every changed line is saved
        /// in one transaction.
        /// </summary>
        public override MainBusinessDTO InternalSave(MainBusinessDTO businessDto)
        {
            var batch = (SupplierPriceListBaseDTO)businessDto;
            try
            {
                InternalValidate(batch, ValidationMode.Save);
                // One error anywhere in the batch blocks the whole save; for example, two price
                // lists with one bad line between them write nothing.
                if (batch.ErrorList.Count == 0)
                {
                    using (var transaction = new PersistentObjectTransaction())
                    {
                        foreach (SupplierPriceListDTO supplierPriceList in batch.SuppliersPriceList)
                        {
                            // Only lines marked dirty are written; each cast relies on
                            // PriceListSupplierValidator having set SageObject to a
                            // StockItemSupplier, either found or newly made.
                            foreach (StockItemSupplierDTO item in supplierPriceList.StockItemSupplierList.Where(i => i.IsDirty))
                            {
                                ((StockItemSupplier)item.SageObject).Update();
                                item.IsSaved = true;
                                item.UpdateStatus = UpdateStatusEnum.Saved;
                            }

                            // A price list is marked saved even when none of its lines was dirty.
                            supplierPriceList.IsSaved = true;
                            supplierPriceList.UpdateStatus = UpdateStatusEnum.Saved;
                        }

                        transaction.Commit();
                    }
                }

                return batch;
            }
            finally
            {
                // Runs whether the save succeeded, was skipped because of errors or threw, so the
                // returned batch carries no Sage objects.
                foreach (SupplierPriceListDTO supplierPriceList in batch.SuppliersPriceList)
                {
                    supplierPriceList.SageObject = null;
                    foreach (StockItemSupplierDTO item in supplierPriceList.StockItemSupplierList)
                    {
                        item.SageObject = null;
                    }
                }
            }
        }
    }
}
