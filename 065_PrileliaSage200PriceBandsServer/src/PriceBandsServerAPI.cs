/*
 * Serves price band operations on Sage 200: it validates and saves batches of price bands and
 * their per-item prices, deletes bands, answers lookup queries and prints band reports. A save
 * runs validation first and writes only when validation returns true. Both validation and saving
 * take the bands from MainPriceBand.PriceBands for the side-by-side layout, or otherwise by
 * casting each entry of PriceBandDetailList, and then work through each band's detail rows in
 * chunks of 100. Writes go through Sage persistent objects, inside a disk-backed transaction held
 * per band or for the whole batch when the DTO asks for one. A price view cache is filled and
 * reset per chunk, the existing-stock cache is reset once a save or validation finishes, and the
 * Sage objects attached to the DTOs are released in finally blocks.
 */
using Prilelia.API.Common;
using Prilelia.API.Common.Licence;
using Prilelia.API.Types;
using Prilelia.DTO.Base;
using Prilelia.DTO.Base.Enums;
using Prilelia.DTO.Base.Interfaces;
using Prilelia.DTO.Base.Models;
using Prilelia.Sage200.Finance.Server.Types.PriceBook;
using Prilelia.Sage200.Finance.Types.PriceBands;
using Prilelia.Sage200.Finance.Server;
using Prilelia.Sage200.Finance.Server.Helper;
using Prilelia.Sage200.Finance.Types.Browse;
using Prilelia.Sage200.Types;
using Prilelia.Sage200.PriceBands.Server.Validation;
using Prilelia.Sage200.PriceBands.Server.Validation.PriceBand;
using Prilelia.Sage200.PriceBands.Server.Validation.Detail;
using Autofac;
using Prilelia.Sage200.Server.Core;
using static Sage.Accounting.Application;
using Sage.Accounting.Exceptions;
using Sage.Accounting.PriceBook;
using Sage.Accounting.PriceBook.Views;
using Sage.Accounting.Reporting;
using Sage.Accounting.Stock.Views;
using Sage.MMS.View.Data.Stock;
using Sage.ObjectStore;
using Sage.Utils;
using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;
using System.Runtime.Serialization;

using Prilelia.Sage200.Server.Types;

namespace Prilelia.Sage200.PriceBands.Server
{
    /// <summary>
    /// Price band API layered on S200BusinessAPI. Each public entry point calls
    /// RegisterInstancesAndReset before it touches Sage objects, apart from Print and
    /// PopulatePriceBandsDetails.
    /// </summary>
    [DataContract]
    public class PriceBandsServerAPI : S200BusinessAPI, IPriceBandsAPI
    {
        private readonly IPriceBandsSDAO _priceBandsSDAO;
        private readonly ICurrencySDAO _currencyDAO;
        private readonly IPrintingService _printingService;
        /// <summary>
        /// Factory delegate that is called with a ValidationMode and returns a fresh band-level
        /// validator group.
        /// </summary>
        private readonly PriceBandValidatorGroup.Factory _priceBandValidatorGroupFactory;
        /// <summary>
        /// Factory delegate for detail-row validator groups. PriceBandsInternalValidation builds a
        /// new group for every band, so no validator state carries over from one band to the next.
        /// </summary>
        private readonly PriceBandDetailValidatorGroup.Factory _priceBandDetailValidatorGroupFactory;
        /// <summary>
        /// Holds the existing price rows for the stock codes of one 100-row chunk at a time. It is
        /// filled with CreatePricesCache and cleared with Reset at the end of each chunk during a
        /// save.
        /// </summary>
        private readonly StockItemPriceViewCache _stockItemPriceViewCache;
        /// <summary>
        /// Supplies stock views by stock code when new price rows are created. It is flagged as not
        /// initialised for each validation chunk and reset after each save or validation.
        /// </summary>
        private readonly ExistingStockItemCache _existingStockItemCache;
        /// <summary>
        /// Duplicate checker shared with the detail validators. It is reset at the start of each
        /// band, before that band's rows are validated.
        /// </summary>
        private readonly PriceBandDetailCheckDuplicate _priceBandDetailCheckDuplicate;




        /// <summary>
        /// Every dependency is required and rejected with ArgumentNullException when null, except
        /// printingService. When printingService is null, Print uses the report helper path
        /// instead.
        /// </summary>
        public PriceBandsServerAPI(
            IAPIServiceAggregate apiServiceAggregate,
            IPriceBandsSDAO priceBandsSDAO,
            ICurrencySDAO currencyDAO,
            Prilelia.Sage200.PriceBands.Server.Validation.PriceBand.PriceBandValidatorGroup.Factory priceBandValidatorGroupFactory,
            Prilelia.Sage200.PriceBands.Server.Validation.Detail.PriceBandDetailValidatorGroup.Factory priceBandDetailValidatorGroupFactory,
            Prilelia.Sage200.PriceBands.Server.Validation.StockItemPriceViewCache stockItemPriceViewCache,
            Prilelia.Sage200.PriceBands.Server.Validation.ExistingStockItemCache existingStockItemCache,
            Prilelia.Sage200.PriceBands.Server.Validation.Detail.PriceBandDetailCheckDuplicate priceBandDetailCheckDuplicate,
            IPrintingService printingService = null)
            : base(apiServiceAggregate)
        {
            this._priceBandsSDAO = priceBandsSDAO ?? throw new ArgumentNullException(nameof(priceBandsSDAO));
            this._currencyDAO = currencyDAO ?? throw new ArgumentNullException(nameof(currencyDAO));
            this._priceBandValidatorGroupFactory = priceBandValidatorGroupFactory ?? throw new ArgumentNullException(nameof(priceBandValidatorGroupFactory));
            this._priceBandDetailValidatorGroupFactory = priceBandDetailValidatorGroupFactory ?? throw new ArgumentNullException(nameof(priceBandDetailValidatorGroupFactory));
            this._stockItemPriceViewCache = stockItemPriceViewCache ?? throw new ArgumentNullException(nameof(stockItemPriceViewCache));
            this._existingStockItemCache = existingStockItemCache ?? throw new ArgumentNullException(nameof(existingStockItemCache));
            this._priceBandDetailCheckDuplicate = priceBandDetailCheckDuplicate ?? throw new ArgumentNullException(nameof(priceBandDetailCheckDuplicate));
            this._printingService = printingService; // Optional, so we don’t need to validate it
        }

        /// <summary>
        /// Module identity used by the base class. Print also passes it to the printing service.
        /// </summary>
        protected override ModuleTypeEnum CurrentModule
        {
            get
            {
                return ModuleTypeEnum.PriceBands;
            }
        }

        protected override LicenceService LicenceServiceFactory()
        {
            // The licence service is built from the two price band licence types through the base
            // helper.
            return this.InternalLicenceServiceFactory<PriceBandsExLicence, PriceBandsLicence>();
        }


        public override MainBusinessDTO InternalSave(MainBusinessDTO batchDTO)
        {
            // The reset runs before the null check, so it happens even when the call then throws.
            RegisterInstancesAndReset();
            // The null check sits outside the try block, so DisposeObjects is never reached with a
            // null batch.
            if (batchDTO == null) throw new System.Exception("No data to save");
            var pbBaseDto = (PriceBandsBaseDTO)batchDTO;

            try
            {
                // Nothing is written unless validation passes in Full mode.
                if (PriceBandsInternalValidation(pbBaseDto, ValidationMode.Full))
                {
                    InternalSavePriceList(pbBaseDto);
                }

                // The stock cache is cleared whether or not anything was written. It is not
                // cleared if validation or saving throws.
                this._existingStockItemCache.Reset();

                return batchDTO;
            }
            finally
            {
                // Runs even on failure, so the allowable warnings and the price objects held by
                // each band are released after every attempt.
                DisposeObjects((PriceBandsBaseDTO)batchDTO);
            }
        }


        /// <summary>
        /// Validation without writing. The boolean result of the validation is discarded, and
        /// callers read the outcome from the messages left on the DTO.
        /// </summary>
        protected override MainBusinessDTO InternalValidate(MainBusinessDTO batchDTO, ValidationMode validationMode)
        {
            try
            {
                // The cast means the batch must be a PriceBandsBaseDTO. A null batch throws here,
                // before any validator runs.
                PriceBandsInternalValidation((PriceBandsBaseDTO)batchDTO, validationMode);

                this._existingStockItemCache.Reset();

                return batchDTO;
            }
            finally
            {
                DisposeObjects((PriceBandsBaseDTO)batchDTO);
            }
        }


        public override MainBusinessDTO Save(MainBusinessDTO batchDTO)
        {
            // The licence check comes first, so an unlicensed call fails before the reset, the
            // validation or any write.
            CheckValidLicence(batchDTO, 5, 5);
            RegisterInstancesAndReset();
            if (batchDTO == null) throw new System.Exception("No data to save");
            var pbBaseDto = (PriceBandsBaseDTO)batchDTO;

            try
            {
                if (PriceBandsInternalValidation(pbBaseDto, ValidationMode.Full))
                {
                    InternalSavePriceList(pbBaseDto);
                }

                this._existingStockItemCache.Reset();
                // Unlike InternalSave, this maps the collected messages in the batch's ErrorList
                // before returning.
                MapMessagesInList(batchDTO.ErrorList);
                return batchDTO;
            }
            finally
            {
                DisposeObjects((PriceBandsBaseDTO)batchDTO);
            }
        }

        public List<PriceBandDeleteParameter> Delete(List<PriceBandDeleteParameter> priceBands)
        {
            RegisterInstancesAndReset();
            // Deletion is handed straight to the data access object. The returned list is whatever
            // it reports back for each parameter.
            return _priceBandsSDAO.DeletePriceBands(priceBands);
        }

        /// <summary>
        /// Walks MainPriceBand.PriceBands and, for each band that has a Sage object, removes its
        /// allowable warnings and disposes the queued StockItemPrice objects. Each slot is nulled
        /// before the list is cleared. Any exception raised during this cleanup is caught and
        /// ignored, so cleanup never hides the outcome of the save or validation.
        /// </summary>
        private void DisposeObjects(PriceBandsBaseDTO baseDto)
        {
            try
            {
                foreach (var priceBand in baseDto.MainPriceBand.PriceBands)
                {
                    if (priceBand.SageObject != null)
                    {
                        var band = (PriceBand)priceBand.SageObject;
                        AllowableWarnings.DeleteAll(band);
                        for (var i = 0; i < priceBand.StockItemPricesToUpdate.Count; i++)
                        {
                            priceBand.StockItemPricesToUpdate[i].Dispose();
                            priceBand.StockItemPricesToUpdate[i] = null;
                        }
                        priceBand.StockItemPricesToUpdate.Clear();
                    }
                }
            }
            catch (Exception)
            {
            }
        }

        /// <summary>
        /// Validates every band and then its detail rows in chunks of 100. The return value is the
        /// result of the last Validate call that ran. In Full mode, any failed band or row counts
        /// as an issue and stops all further validation, so false comes back. In other modes, a
        /// failure counts only if the DTO reports errors or cancelled warnings. Example in Full
        /// mode: band A passes, row 37 of band A fails, the inner loops break, the outer loop
        /// breaks, and false is returned without band B being checked.
        /// </summary>
        private bool PriceBandsInternalValidation(
            PriceBandsBaseDTO dto,
            ValidationMode validationMode)
        {
            var isValid = true;
            var priceBandValidatorGroup = this._priceBandValidatorGroupFactory(validationMode);
            // In the side-by-side layout the bands live under MainPriceBand. Otherwise each entry
            // of PriceBandDetailList is itself cast to a band DTO.
            var priceBandsCollection = dto.PriceBandType != PriceBandType.SideBySide ? dto.PriceBandDetailList.Select(x => (PriceBandsDTO)x) : dto.MainPriceBand.PriceBands;

            foreach (var priceBandDTO in priceBandsCollection)
            {
                var priceBandDetailValidatorGroup = this._priceBandDetailValidatorGroupFactory(validationMode);
                var validationIssue = false;

                // Progress is published per band before its validators run, so a long batch
                // reports which band it is on.
                EventPublisher.Publish(new ShowProgressEvent("Validating " + priceBandDTO.Name));

                isValid = priceBandValidatorGroup.Validate(priceBandDTO);

                // A band that failed only softly in a non-Full mode still has its rows validated.
                if (!isValid && (validationMode == ValidationMode.Full || priceBandDTO.HasErrorsOrCancelledWarnings))
                    validationIssue = true;

                var priceBand = (PriceBand)priceBandDTO.SageObject;

                this._priceBandDetailCheckDuplicate.Reset();

                if (!validationIssue)
                {
                    // Example of the chunking: 250 rows are checked as 100, 100 and 50. Each chunk
                    // publishes its codes on the band and marks the stock cache as not initialised
                    // before its rows run.
                    foreach (var priceBandDetailDTOs in this.SplitBySize(priceBandDTO.PriceBandDetailList, 100))
                    {
                        priceBandDTO.CurrentStockCodes = priceBandDetailDTOs.Select(d => d.StockItemCode).ToArray();

                        this._existingStockItemCache.IsInitialised = false;

                        foreach (var priceBandDetailDTO in priceBandDetailDTOs)
                        {
                            isValid = priceBandDetailValidatorGroup.Validate(priceBandDetailDTO);
                            if (!isValid)
                            {
                                if (validationMode == ValidationMode.Full || priceBandDetailDTO.HasErrorsOrCancelledWarnings)
                                {
                                    validationIssue = true;
                                    // Breaks out of the row loop only. The check below then stops
                                    // the remaining chunks of this band.
                                    break;
                                }
                            }
                        }

                        if (validationIssue) break;
                    }
                }

                // If we have a limited price band, update the output messages
                if (dto.PriceBandType == PriceBandType.SideBySide)
                    dto.ErrorList.AddRange(priceBandDTO.ErrorList);

                // In Full mode the first band with a problem stops validation of the
                // remaining bands.
                if (validationIssue && validationMode == ValidationMode.Full)
                    break;
            }

            // Comes from the last Validate call, whether that was for a band or for a detail row.
            return isValid;
        }

        /// <summary>
        /// Alternative validation pass with different branching. A band that fails with errors or
        /// cancelled warnings is skipped. A failure in Full mode, or with a critical validator,
        /// returns false at once. Only a soft band failure in a non-Full mode leads on to row
        /// validation. Row checking stops when the whole batch DTO reports errors, and the last
        /// validator result is returned.
        /// </summary>
        private bool InternalValidationProcess(PriceBandsBaseDTO dto, ValidationMode validationMode)
        {
            var result = true;
            var validationIssue = false;

            var priceBandValidatorGroup = this._priceBandValidatorGroupFactory(validationMode);
            // A single detail validator group is shared across every band in this pass, unlike
            // PriceBandsInternalValidation.
            var priceBandDetailValidatorGroup = this._priceBandDetailValidatorGroupFactory(validationMode);

            var priceBandsCollection = dto.PriceBandType != PriceBandType.SideBySide ? dto.PriceBandDetailList.Select(x => (PriceBandsDTO)x) : dto.MainPriceBand.PriceBands;


            foreach (var priceBandDTO in priceBandsCollection)
            {
                EventPublisher.Publish(new ShowProgressEvent("Validating " + priceBandDTO.Name));

                result = priceBandValidatorGroup.Validate(priceBandDTO);

                if (!result)
                {
                    if (priceBandDTO.HasErrorsOrCancelledWarnings)
                    {
                        continue;
                    }

                    if (validationMode == ValidationMode.Full || priceBandValidatorGroup.IsCritical ||
                        priceBandValidatorGroup.CriticalValidatorFailed)
                        return false;

                    var priceBand = (PriceBand)priceBandDTO.SageObject;

                    this._priceBandDetailCheckDuplicate.Reset();
                    
                    foreach (var priceBandDetailDTOs in this.SplitBySize(priceBandDTO.PriceBandDetailList, 100))
                    {
                        priceBandDTO.CurrentStockCodes = priceBandDetailDTOs.Select(d => d.StockItemCode).ToArray();

                        this._existingStockItemCache.IsInitialised = false;

                        foreach (var priceBandDetailDTO in priceBandDetailDTOs)
                        {
                            result = priceBandDetailValidatorGroup.Validate(priceBandDetailDTO);
                            if (dto.HasErrorsOrCancelledWarnings)
                            {
                                validationIssue = true;
                                break;
                            }
                        }

                        if (validationIssue) break;
                    }
                }

                // If we have a limited price band, update the output messages
                if (dto.PriceBandType == PriceBandType.SideBySide)
                    if (dto.HasErrorsOrCancelledWarnings)
                        dto.ErrorList.AddRange(priceBandDTO.ErrorList);
            }

            return result;
        }

        /// <summary>
        /// Lazily yields consecutive ranges of at most size rows. The last range takes whatever
        /// remains, computed as Math.Min(size, Count - i). An empty list yields nothing, and a size
        /// of zero or less would never advance.
        /// </summary>
        private IEnumerable<List<PriceBandsDetailDTO>> SplitBySize(PriceBandDetailList mainCollection, int size)
        {
            for (var i = 0; i < mainCollection.Count; i += size)
                yield return mainCollection.GetRange(i, Math.Min(size, mainCollection.Count - i));
        }

        /// <summary>
        /// Writes a band's detail rows onto an existing band, or onto a new band that is not
        /// universal. Rows whose item already has a price row are updated only when
        /// SetSageObjectDetail reports a change. Rows without a price row are created when the band
        /// is limited, and throw for any other band type. Work is done in 100-row chunks, each
        /// backed by a freshly loaded price view cache.
        /// </summary>
        private void SaveLimitedOrExistingUniversalPriceList(PriceBandsDTO priceBandDTO)
        {
            var band = (PriceBand)priceBandDTO.SageObject;
            var isUniversal = false;
            var clearAllPrices = false;

            if (band.PriceBandType == PriceBandTypeEnum.Limited)
            {
                // Set only for limited bands. It allows rows missing from the band to be created
                // as new price rows, and without it the missing-row branch below throws.
                isUniversal = true;
                // ReplaceAll on an existing limited band wipes every stored price first, after which
                // each detail row is added fresh and the price cache is not consulted.
                if (!band.IsNew && priceBandDTO.SaveOption == PriceListSaveOption.ReplaceAll)
                {
                    band.StockItemPrices.Clear();
                    band.StockItemPrices.Update();
                    clearAllPrices = true;
                }
            }
            // The band header is written before any prices, so new price rows can reference its
            // PriceBand key.
            band.Update(UpdateFlags.AllowOverrideProtectedProperty);

            if (!ModuleAccessCheck.CanAmend())
            {
                // Without amend access only the band header is saved. The detail loop and
                // UnlockChildren are skipped.
                return;
            }

            foreach (var priceBandDetailDTOs in this.SplitBySize(priceBandDTO.PriceBandDetailList, 100))
            {
                var stockCodes = priceBandDetailDTOs.Select(d => d.StockItemCode).ToArray();

                if (!clearAllPrices)
                {
                    // After a full clear there are no stored prices to look up, so the cache is
                    // neither loaded nor read and every row takes the new-row path.
                    this._stockItemPriceViewCache.CreatePricesCache(stockCodes, band);
                }

                foreach (var priceBandDetailDTO in priceBandDetailDTOs)
                {
                    StockItemStockItemPriceView currentView = null;
                    
                    if (!clearAllPrices)
                    {
                        currentView = this._stockItemPriceViewCache.GetPrice(priceBandDetailDTO.StockItemCode);
                    }

                    StockItemPrice currentPrice;
                    if (currentView == null)
                    {
                        if (!isUniversal)
                        {
                            // The message names the stock code and the band so the caller can see
                            // which row has no stored price.
                            throw new System.Exception("Stock item " + priceBandDetailDTO.StockItemCode + " missing from universal price list " + priceBandDTO.Name);
                        }
                        
                        priceBandDetailDTO.IsNew = true;

                        var stockView = this._existingStockItemCache.GetStockView(priceBandDetailDTO.StockItemCode);
                        currentPrice = new StockItemPrice();
                        // The free-of-charge warning is allowed so that a zero price does not
                        // block AddNew.
                        AllowableWarnings.Add(currentPrice, typeof(PriceStructureStockItemFreeOfChargeException));
                        currentPrice.ItemDbKey = stockView.StockItem.Item;
                        currentPrice.PriceBandDbKey = band.PriceBand;

                        // The return value is ignored here because a new row is always added.
                        SetSageObjectDetail(currentPrice, priceBandDetailDTO);
                        currentPrice.AddNew();

                        priceBandDetailDTO.IsSaved = true;
                    }
                    else
                    {
                        priceBandDetailDTO.IsNew = false;
                        currentPrice = currentView.StockItemPrice;

                        // The stored row is written back only when the flag or the price actually
                        // changed, and only then is the DTO marked as saved.
                        if (this.SetSageObjectDetail(currentPrice, priceBandDetailDTO))
                        {
                            currentPrice.Update();
                            priceBandDetailDTO.IsSaved = true;
                        }
                    }
                }

                // Releases this chunk's cached views before the next chunk loads its own codes.
                this._stockItemPriceViewCache.Reset();
            }

            band.UnlockChildren();
        }

        /// <summary>
        /// Saves every band in the batch. New universal bands are created with a price row for each
        /// eligible stock item. Other new bands and all existing bands go through
        /// SaveLimitedOrExistingUniversalPriceList. Customer links and queued price updates are
        /// then applied and the band is updated. TransactionSizeLevel picks one transaction for the
        /// batch, one per band, or none when it matches neither level.
        /// </summary>
        private void InternalSavePriceList(PriceBandsBaseDTO baseDto)
        {
            var priceBands = (baseDto.PriceBandType != PriceBandType.SideBySide ? baseDto.PriceBandDetailList.Select(x => (PriceBandsDTO)x) : baseDto.MainPriceBand.PriceBands);
            PersistentObjectTransaction transaction = null;
            try
            {
                if (baseDto.TransactionSizeLevel == (int)TransactionSizeLevel.AllPriceBands)
                {
                    // One disk-backed transaction covers every band, so a failure before the final
                    // commit leaves none of the batch committed.
                    transaction = new PersistentObjectTransaction(RollbackStorageType.Disk);
                }

                foreach (var priceBandDTO in priceBands)
                {
                    if (baseDto.TransactionSizeLevel == (int)TransactionSizeLevel.IndividualPriceBands)
                    {
                        // A new transaction is opened for each band and committed at the end of
                        // that band's loop body, so bands saved earlier stay committed if a later
                        // one fails.
                        transaction = new PersistentObjectTransaction(RollbackStorageType.Disk);
                    }

                    var band = (PriceBand)priceBandDTO.SageObject;


                    if (band.IsNew)
                    {
                        EventPublisher.Publish(new ShowProgressEvent("Creating " + priceBandDTO.Name));
                        if (band.PriceBandType != PriceBandTypeEnum.Universal)
                        {
                            SaveLimitedOrExistingUniversalPriceList(priceBandDTO);
                        }
                        else
                        {
                            CreateNewUniversalPriceBand(priceBandDTO);
                        }
                        BusinessAPI.Logger.Info(LogMessage(priceBandDTO.Name + " price band created."));
                    }
                    else
                    {
                        SaveLimitedOrExistingUniversalPriceList(priceBandDTO);
                        // For existing bands the progress event is published after the prices are
                        // saved, not before as for new bands.
                        EventPublisher.Publish(new ShowProgressEvent("Updating " + priceBandDTO.Name));
                        BusinessAPI.Logger.Info(LogMessage(priceBandDTO.Name + " price band updated."));
                    }

                    foreach (var customer in priceBandDTO.CustomersToAdd)
                    {
                        // The already-in-group warning is allowed only for the AddCustomer call
                        // and is removed straight after it.
                        AllowableWarnings.Add(customer, typeof(CustomerAlreadyBelongsToPriceGroupException));
                        ((PriceBookCustomer)customer).PriceBand = band;
                        band.AddCustomer((PriceBookCustomer)customer);
                        AllowableWarnings.DeleteAll(customer);
                    }
                    foreach (var customer in priceBandDTO.CustomersToDelete)
                    {
                        band.RemoveCustomer((PriceBookCustomer)customer);
                    }
                    foreach (var stockItemPrice in priceBandDTO.StockItemPricesToUpdate)
                    {
                        ((StockItemPrice)stockItemPrice).Update();
                    }
                    // The final band update follows the customer and price changes, so it is
                    // written after them.
                    band.Update();

                    if (baseDto.TransactionSizeLevel == (int)TransactionSizeLevel.IndividualPriceBands)
                    {
                        transaction.Commit();
                        transaction.Dispose();
                    }

                }

                /*
                 * This is done here because multiple PBH can exist.
                 * If it was to be done per pricePand we would get a problem because we would lose the child to the other PB.
                 */
                if (baseDto.TransactionSizeLevel == (int)TransactionSizeLevel.AllPriceBands)
                {
                    transaction.Commit();
                    transaction.Dispose();
                }
            }
            catch
            {
                throw;
            }
            finally
            {
                // Disposes whatever transaction is still referenced, including one left
                // uncommitted by an exception.
                transaction?.Dispose();
            }
        }

        /// <summary>
        /// Copies the use-standard flag and the price from a detail DTO onto a Sage price row, and
        /// returns true when either value changed. On the standard band the flag is never touched
        /// and the price is always compared. On other bands a null flag becomes false when a price
        /// was supplied. Example on a non-standard band: DTO flag null, price 12.50; stored row has
        /// use-standard true, price 10. The DTO flag becomes false, the row's flag is set to false,
        /// the price becomes 12.50, and true is returned.
        /// </summary>
        protected bool SetSageObjectDetail(StockItemPrice stockItemPrice, PriceBandsDetailDTO pbDetailDTO)
        {
            var changeDetected = false;

            if (!stockItemPrice.PriceBand.ThisIsTheStandardBand)
            {
                if (pbDetailDTO.UseStandardPrice == null)
                {
                    // we only want to set the use standard if we have attempted to specify a price
                    if (pbDetailDTO.Price != null)
                    {
                        pbDetailDTO.UseStandardPrice = false;
                    }
                }

                if (pbDetailDTO.UseStandardPrice != null)
                {
                    if (pbDetailDTO.UseStandardPrice != stockItemPrice.UseStandard)
                    {
                        stockItemPrice.UseStandard = (bool)pbDetailDTO.UseStandardPrice;
                        changeDetected = true;
                    }
                }
            }

            // Reached whenever the row does not use the standard price, so Price must hold a value
            // here or reading Price.Value throws.
            if (!stockItemPrice.UseStandard || stockItemPrice.PriceBand.ThisIsTheStandardBand)
            {
                if (pbDetailDTO.Price.Value != stockItemPrice.Price)
                {
                    // The free-of-charge warning is allowed so that a price of 0 can be saved.
                    AllowableWarnings.Add(stockItemPrice, typeof(PriceStructureStockItemFreeOfChargeException));
                    stockItemPrice.Price = pbDetailDTO.Price.Value;
                    changeDetected = true;
                }
            }

            return changeDetected;
        }

        /// <summary>
        /// Snapshot of one source price row, holding its price and use-standard flag. It is stored
        /// in the hashtable built by CreateOtherPricesHashtable, keyed by item key.
        /// </summary>
        private struct StockItemPriceInfo
        {
            public StockItemPriceInfo(decimal dPrice, bool bUseStandard)
            {
                this.Price = dPrice;
                this.UseStandard = bUseStandard;
            }

            public decimal Price { get; }
            public bool UseStandard { get; }
        }

        /// <summary>
        /// Creates a price row for every stock item type that is not markup-based and not the SOP
        /// product group. A row is taken from the band's detail list when its code matches.
        /// Otherwise it is seeded from the selling price term: term 1 copies from the standard
        /// band, term 2 from the band named in PricesFromPriceBand, and any other term uses a price
        /// of 0. Duplicate-key and referential-integrity failures on a row are swallowed so the
        /// loop continues, and the method always returns true.
        /// </summary>
        protected bool CreateNewUniversalPriceBand(PriceBandsDTO priceBandDTO)
        {
            var band = (PriceBand)priceBandDTO.SageObject;

            var sellingPriceTerm = 0;
            // The data access object writes the term into sellingPriceTerm through the ref
            // argument, based on SetStartingPrices.
            _priceBandsSDAO.GetSellingPriceTerm(priceBandDTO.SetStartingPrices, ref sellingPriceTerm);

            Hashtable priceHasTable = null;

            if (sellingPriceTerm == 2 || sellingPriceTerm == 1)
            {
                PriceBand copyPriceBand;
                if (sellingPriceTerm == 1)
                {
                    copyPriceBand = Sage.Accounting.PriceBook.PriceBands.ReturnStandardBand();
                }
                else
                {
                    copyPriceBand = _priceBandsSDAO.GetSagePriceBands(priceBandDTO.PricesFromPriceBand);
                }

                // With term 1 the source is the standard band and every entry is flagged
                // use-standard. So the new rows take the use-standard flag and keep their default
                // price. With term 2 each entry keeps the flag of the source band's own row.
                priceHasTable = CreateOtherPricesHashtable(copyPriceBand, sellingPriceTerm == 1);
            }

            // Counts only rows that were not supplied in the detail list.
            priceBandDTO.UniversalPricesAdded = 0;

            // The band is written first so its PriceBand key exists before any price rows refer to
            // it.
            band.Update(UpdateFlags.AllowOverrideProtectedProperty);
            var stockItemTypesView = new StockItemTypeViews();
            stockItemTypesView.Query.Filters.Add(new Filter("DoItemsUseMarkup", false));
            // In pricing banding we do not show live component items if the attribute is on, so I don't want to test for bomType
            // In fact they should not be listed on the stockItemTypesView because they cannot be sold - but I am going to future proof
            stockItemTypesView.Query.Filters.Add(new Filter("ThisIsTheSOPProductGroup", false));
            // we are not going to add the SOP product group

            var stockItemPrice = new StockItemPrice();
            // This first instance only exists so the DeleteAll at the top of the loop always has
            // an object to clear. Each iteration builds its own row.
            AllowableWarnings.Add(stockItemPrice, typeof(PriceStructureStockItemFreeOfChargeException));

            stockItemPrice.PriceBandDbKey = band.PriceBand;

            foreach (StockItemTypeView stockItemTypeView in stockItemTypesView)
            {
                try
                {
                    // Clears the warning allowed on the previous row before a new row replaces it.
                    AllowableWarnings.DeleteAll(stockItemPrice);
                    stockItemPrice = new StockItemPrice();
                    stockItemPrice.PriceBandDbKey = band.PriceBand;
                    stockItemPrice.ItemDbKey = stockItemTypeView.Item;
                    AllowableWarnings.Add(stockItemPrice, typeof(PriceStructureStockItemFreeOfChargeException));

                    // Codes are compared with null treated as an empty string. The first matching
                    // detail row wins.
                    var stockItemPriceDetailsDto = priceBandDTO.PriceBandDetailList.Find(x => (x.StockItemCode ?? "") == (stockItemPrice.Item.Code ?? ""));
                    if (stockItemPriceDetailsDto != null)
                    {
                        stockItemPriceDetailsDto.IsSaved = true;
                        stockItemPriceDetailsDto.IsNew = true;
                        // Forcing the flag to false makes SetSageObjectDetail take the explicit
                        // price path on a non-standard band.
                        stockItemPriceDetailsDto.UseStandardPrice = false;

                        SetSageObjectDetail(stockItemPrice, stockItemPriceDetailsDto);
                    }
                    else
                    {
                        // When a source hashtable exists but holds no entry for this item, the row
                        // keeps its defaults.
                        if (priceHasTable != null)
                        {
                            if (priceHasTable.ContainsKey(stockItemPrice.ItemDbKey))
                            {
                                var stockItemPriceInfo = (StockItemPriceInfo)priceHasTable[stockItemPrice.ItemDbKey];
                                // When the source entry uses the standard price, only the flag is
                                // copied and Price keeps the default of this item's new instance.
                                if (stockItemPriceInfo.UseStandard)
                                {
                                    stockItemPrice.UseStandard = true;
                                }
                                else
                                {
                                    if (!band.ThisIsTheStandardBand)
                                    {
                                        stockItemPrice.UseStandard = false;
                                    }
                                    stockItemPrice.Price = stockItemPriceInfo.Price;
                                }
                            }
                        }
                        else
                        {
                            // Reached only when the term was neither 1 nor 2, so there is no
                            // source band.
                            stockItemPrice.Price = 0;
                        }
                        priceBandDTO.UniversalPricesAdded++;
                    }

                    stockItemPrice.PriceBandDbKey = band.PriceBand;
                    stockItemPrice.AddNew();
                }
                catch (DuplicateKeyException) { }
                catch (Sage.ObjectStore.ReferentialIntegrityException) { }
            }

            return true;
        }

        /// <summary>
        /// Builds a map from item key to price and flag for every price row of the source band.
        /// Rows of the standard band take the bUseStandard argument in place of their own flag.
        /// Hashtable.Add throws ArgumentException if the same item key appears twice.
        /// </summary>
        private Hashtable CreateOtherPricesHashtable(PriceBand copyFromPriceBand, bool bUseStandard)
        {
            var enumerator = (IEnumerator)copyFromPriceBand.StockItemPrices.GetEnumerator();
            StockItemPriceInfo stockItemPriceInfo;
            var ht = new Hashtable();

            while (enumerator.MoveNext())
            {
                var stockItemPrice = (StockItemPrice)enumerator.Current;
                if (!copyFromPriceBand.ThisIsTheStandardBand)
                    stockItemPriceInfo = new StockItemPriceInfo(stockItemPrice.Price, stockItemPrice.UseStandard);
                else
                    stockItemPriceInfo = new StockItemPriceInfo(stockItemPrice.Price, bUseStandard);
                ht.Add(stockItemPrice.ItemDbKey, stockItemPriceInfo);
            }
            return ht;
        }
        /// <summary>
        /// Fills the band DTOs through the data access object: the detail list for the AsList
        /// layout, otherwise MainPriceBand.PriceBands. It does not call RegisterInstancesAndReset,
        /// unlike the query methods below.
        /// </summary>
        public PriceBandsBaseDTO PopulatePriceBandsDetails(PriceBandsBaseDTO dto)
        {
            if (dto.PriceBandType == PriceBandType.AsList)
            {
                _priceBandsSDAO.PopulatePriceBands(dto.PriceBandDetailList);
            }
            else
            {
                _priceBandsSDAO.PopulatePriceBands(dto.MainPriceBand.PriceBands);
            }

            return dto;
        }
        /// <summary>
        /// Each query method resets the Sage instances and then delegates to a data access object,
        /// copying sequences into a List.
        /// </summary>
        public List<PriceBandBrowseDTO> GetPriceBandsBrowse(BrowseGetDataArgs dataArgs)
        {
            RegisterInstancesAndReset();
            return _priceBandsSDAO.GetPriceBandsBrowse(dataArgs).ToList();
        }
        public List<CodeAndNameDTO> GetPriceBandTypes()
        {
            RegisterInstancesAndReset();
            return _priceBandsSDAO.GetPriceBandTypes().ToList();
        }
        public List<CodeAndNameDTO> GetSellingPriceTerms()
        {
            RegisterInstancesAndReset();
            return _priceBandsSDAO.GetSellingPriceTerms().ToList();
        }
        public List<PriceBandsDTO> GetPriceBandsForCodes(PriceBandsDataServiceArgs dataArgs)
        {
            RegisterInstancesAndReset();
            return _priceBandsSDAO.GetPriceBandsForCodes(dataArgs);
        }
        public List<PriceBandsDTO> GetPriceBandByParameters(PriceBandsDataServiceArgs dataArgs)
        {
            RegisterInstancesAndReset();
            return _priceBandsSDAO.GetPriceBandsByParameters(dataArgs);
        }
        public List<LinkedCustomerBrowseDTO> GetLinkedCustomers()
        {
            RegisterInstancesAndReset();
            // Linked customers come from the same price band data access object, with no filtering
            // here.
            return _priceBandsSDAO.GetLinkedCustomeras();
        }
        public List<CodeAndNameDTO> GetCurrencies()
        {
            RegisterInstancesAndReset();
            // Currencies come from the separate currency data access object.
            return _currencyDAO.GetFinancialCurrencies();
        }







        /// <summary>
        /// Prints the given band codes with the chosen layout. When a printing service is present
        /// it does the work and its result is returned, with the module and an empty string passed
        /// along. Otherwise the report helper is used, and a null or empty list returns true
        /// without printing anything.
        /// </summary>
        public bool Print(List<string> priceBands, string useLayout)
        {
            // NEW implementation (using printing service)
            if (_printingService != null)
            {
                var printObject = new CommonPrintObject
                {
                    DocumentNos = priceBands,
                    Layout = useLayout
                };

                return _printingService.PrintReport(this.CurrentModule, printObject, "");
            }
            
            // OLD implementation
            if (priceBands == null || priceBands.Count == 0)
            {
                return true;
            }

            var reportHelper = new ReportHelper();
            var printItems = new List<object>();
            foreach (var priceBand in priceBands)
            {
                printItems.Add(priceBand);
            }
            
            // The callback fills the report criteria: one criterion named by KeyCriteria whose
            // values are the band codes, followed by blank criteria for each name in
            // IgnorableCriterias.
            return reportHelper.PrintItems(printItems, useLayout, (criteria, sageItems) =>
            {
                var criterion = criteria.Add();
                criterion.Name = this.KeyCriteria;
                var myArray = new List<object>();
                foreach (var priceBand in priceBands)
                {
                    myArray.Add(priceBand);
                }
                criterion.Values = myArray.ToArray();

                var ignorableCriterias = this.IgnorableCriterias;

                reportHelper.AddBlankCriterion(criteria, ignorableCriterias);
            });
        }

        /// <summary>
        /// A new list is built on each read, so a caller changing it does not affect later reads.
        /// </summary>
        public List<string> IgnorableCriterias
        {
            get
            {
                var ignorableCriterias = new List<string>
                {
                    "UseStandard", "ProductGroupCode", "StockItemCode", "PriceBandCurrency",
                    "SearchValueID_1", "SearchValueID_2", "SearchValueID_3"
                };
                return ignorableCriterias;
            }
        }

        /// <summary>
        /// Name of the report criterion that carries the band codes in the report helper path of
        /// Print.
        /// </summary>
        public string KeyCriteria
        {
            get
            {
                return "PriceBand";
            }
        }
    }
}
