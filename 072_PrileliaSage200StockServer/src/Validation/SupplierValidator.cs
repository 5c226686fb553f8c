/*
 * Validates the up to five supplier slots on a stock DTO and copies them onto the Sage stock
 * item's supplier list. InternalValidate first handles phantom BOM items. These may keep suppliers
 * only when the SuppliersOnPhantom warning is ignored, and even then their references are cleared.
 * Otherwise PopulateSuppliers walks slots 1 to 5 in order and calls PopulateSupplier for each.
 * PopulateSupplier looks up the supplier, then reuses or creates a StockItemSupplier and copies
 * quantities, prices, lead time, the preferred flag and the pricing source onto it. Errors are
 * recorded through AddMessage and reported as a false result, and Sage accounting exceptions are
 * rethrown with the slot position and account name.
 */
using System;
using System.Collections.Generic;
using Prilelia.API.Common.Validation;
using Prilelia.DTO.Base.Interfaces;
using Prilelia.Sage200.Finance.Server;
using Prilelia.Sage200.Finance.Server.PurchaseLedger;
using Prilelia.Sage200.Finance.Server.Types;
using Prilelia.Sage200.Server.Types;
using Sage.Accounting.Common;
using Sage.Accounting.Exceptions;
using Sage.Accounting.Exceptions.Common;
using Sage.Accounting.Exceptions.Commercials;
using Sage.Accounting.PurchaseLedger;
using Sage.Accounting.Stock;
using Sage.ObjectStore;

namespace Prilelia.Sage200.Stock.Server.Validation
{
    public class SupplierValidator : StockBaseValidator
    {
        private ICountrySDAO _countrySDAO;
        private ISupplierDAO _supplierDAO;
        private ICacheManager _cacheManager;

        /// <summary>
        /// Only the three dependencies kept by this class are null-checked here; the others are
        /// passed to the base class.
        /// </summary>
        public SupplierValidator(IValidatorServiceAggregate validatorServiceAggregate, ICacheManager cacheManager,
            StockServerDAO stockServerDAO, IStockSystemValuesProvider stockSystemValuesProvider, ICountrySDAO countrySDAO,
            ISupplierDAO supplierDAO) : base(validatorServiceAggregate, stockServerDAO, stockSystemValuesProvider)
        {
            if (countrySDAO == null)
            {
                throw new ArgumentNullException("countrySDAO");
            }

            if (supplierDAO == null)
            {
                throw new ArgumentNullException("supplierDAO");
            }

            if (cacheManager == null)
            {
                throw new ArgumentNullException("cacheManager");
            }

            _cacheManager = cacheManager;
            _countrySDAO = countrySDAO;
            _supplierDAO = supplierDAO;
        }

        /// <summary>
        /// True when any of the five slots has a non-blank account reference.
        /// </summary>
        private Boolean AreSuppliers(StockDto stock)
        {
            return !String.IsNullOrWhiteSpace(stock.Supplier1.AccountReference) ||
                   !String.IsNullOrWhiteSpace(stock.Supplier2.AccountReference) ||
                   !String.IsNullOrWhiteSpace(stock.Supplier3.AccountReference) ||
                   !String.IsNullOrWhiteSpace(stock.Supplier4.AccountReference) ||
                   !String.IsNullOrWhiteSpace(stock.Supplier5.AccountReference);
        }

		/// <summary>
		/// Phantom items that carry suppliers fail unless IgnoreWarning returns true for
		/// "SuppliersOnPhantom". In that case all five references are blanked and supplier
		/// population is skipped entirely.
		/// </summary>
		protected override bool InternalValidate(StockDto stockDto)
		{

            StockItem stockItem = (StockItem)stockDto.SageObject;
            
            if (stockItem.BOMItemType == BOMItemTypeEnum.EnumBOMItemTypePhantom & AreSuppliers(stockDto))
            {
                if (!IgnoreWarning(stockDto, "SuppliersOnPhantom"))
                    return false;
                
                stockDto.Supplier1.AccountReference = "";
                stockDto.Supplier2.AccountReference = "";
                stockDto.Supplier3.AccountReference = "";
                stockDto.Supplier4.AccountReference = "";
                stockDto.Supplier5.AccountReference = "";
                return true;
            }
            
            return PopulateSuppliers(stockItem, stockDto);
        }

        private Boolean PopulateSuppliers(StockItem stockItem, StockDto stockdto)
        {
            var supplierDtoArr = new[] { stockdto.Supplier1, stockdto.Supplier2, stockdto.Supplier3, stockdto.Supplier4, stockdto.Supplier5 };
            string accountNameTemp = null;
            // Slots are processed in order 1 to 5, and the first slot that fails stops the loop,
            // so later slots are left untouched.
            for (var position = 1; position <= 5; position++)
            {
                try
                {
                    accountNameTemp = supplierDtoArr[position - 1].AccountName;
                    if (!PopulateSupplier(stockItem, supplierDtoArr[position - 1], position))
                    {
                        return false;
                    }
                    
                
                }
                catch (SageAccountingException ex)
                {
                    // The message is prefixed with the slot and its account name; for position 2
                    // it starts "Supplier 2:", then the account name, then " - " and the original
                    // message.
                    throw new SageAccountingException(string.Format("Supplier {0}:{1} - {2}", position,accountNameTemp,  ex.Message));
                }
            }

            return true;
        }

        private Boolean PopulateSupplier(StockItem stockItem, SuppliersDTO supplierDTO, Int32 index)
        {
            // A blank slot is treated as valid and changes nothing.
            if (String.IsNullOrWhiteSpace(supplierDTO.AccountReference))
                return true;
            var isValid = true;
            StockItemSupplier stockItemSupplierNL = null;
            Supplier supplier = _supplierDAO.GetSupplier(supplierDTO.AccountReference);
            if (supplier == null)
            {
                AddMessage("SupplierNotValid", supplierDTO.AccountReference);
                return false;
            }
            
            if (SageVersionProvider.SageVersion > 19 && Convert.ToInt32(supplier.SupplierAccount.Fields["SYSAccountStatusDbKey"].Value) == 1)
            {
                // hidden account: show error
                this.AddMessage("HiddenAccount");
                return false;
            }

            // If the item already has an entry at this position, that entry is reused. When its
            // supplier differs, entries are searched for one whose reference matches the DTO. If
            // none matches, the positional entry is repointed to the new supplier.
            if (stockItem.Suppliers.Count >= index)
            {
                stockItemSupplierNL = stockItem.Suppliers[index - 1];
                if (((stockItemSupplierNL.Supplier.Reference ?? "") != (supplier.Reference ?? "")))
                {
                    foreach (StockItemSupplier stockItemSupplierNLTmp in stockItem.Suppliers)
                    {
                        if ((stockItemSupplierNLTmp.Supplier.Reference ?? "") ==
                            (supplierDTO.AccountReference ?? ""))
                        {
                            stockItemSupplierNL = stockItemSupplierNLTmp;
                            break;
                        }
                    }

                    if (((stockItemSupplierNL.Supplier.Reference ?? "") != (supplierDTO.AccountReference ?? "")))
                    {
                        stockItemSupplierNL.Supplier = supplier;
                    }
                }
            }

            // Null here means the item has fewer entries than this position, so a new entry is
            // created for the looked-up supplier.
            if (stockItemSupplierNL == null)
            {
                if (String.IsNullOrWhiteSpace(supplierDTO.AccountReference))
                    return true;
                stockItemSupplierNL = new StockItemSupplier();
                stockItemSupplierNL.Supplier = supplier;
                stockItemSupplierNL.Item = stockItem;
            }

            // Quantities are applied only when supplied. A non-null stock code, including an empty
            // one, overwrites the current code.
            if (supplierDTO.MinimumOrderQuantity.HasValue)
                stockItemSupplierNL.MinimumOrderQuantity = (Decimal)supplierDTO.MinimumOrderQuantity.Value;
            if (supplierDTO.UsualOrderQuantity.HasValue)
                stockItemSupplierNL.UsualOrderQuantity = (Decimal)supplierDTO.UsualOrderQuantity.Value;
            if (supplierDTO.SupplierStockCode != null)
                stockItemSupplierNL.SupplierStockCode = supplierDTO.SupplierStockCode;

            if (!String.IsNullOrWhiteSpace(supplierDTO.IsPreferred))
            {
                //validate check boolean value
                if (!ValidateBooleanValue(supplierDTO.IsPreferred, "Invalid supplier preferred value"))
                {
                    isValid = false;
                }
                else
                {
                    // Values that pass ValidateBooleanValue map to true only when they trim and
                    // upper-case to "Y": " y " gives true, "N" gives false.
                    var preferredSupplierNL = supplierDTO.IsPreferred.Trim().ToUpper() == "Y" ? true : false;
                    if (stockItemSupplierNL.Preferred != preferredSupplierNL)
                    {
                        stockItemSupplierNL.Preferred = preferredSupplierNL;
                        ((MetaDataObject)stockItem).IsDirty = true;
                        // Besides updating the flag, the item is marked dirty and
                        // ConfirmPreferredSupplierException is registered as an allowable warning
                        // for this entry.
                        Sage.Accounting.Application.AllowableWarnings.Add(stockItemSupplierNL, typeof(ConfirmPreferredSupplierException));
                    }
                }
            }

            // Applies to versions below 20, or version 20 with a build below 35. For example, 20
            // build 34 enters this block, while 20 build 35 or version 21 does not.
            if ((SageVersionProvider.SageVersion == 20 && SageVersionProvider.SageBuildVersion < 35) ||
                SageVersionProvider.SageVersion < 20)
            {
                if (_stockSystemValuesProvider.IsIrishCountryCode())
                {
                    if (supplierDTO.CountryOfOrigin != null
                        && (supplierDTO.CountryOfOrigin.TrimEnd() ?? "") != (stockItem.CountryOfOrigin.Code ?? ""))
                    {
                        // A country that is blank after trimming resets the item's country of
                        // origin to a newly created code; any other value must resolve through the
                        // country lookup, or the slot fails.
                        if (string.IsNullOrEmpty(supplierDTO.CountryOfOrigin.TrimEnd()))
                        {
                            stockItem.CountryOfOrigin = Sage.Accounting.SystemManager.CountryCodeFactory.Factory.CreateNew();
                        }
                        else
                        {
                            var countryCode = _countrySDAO.GetCounty(supplierDTO.CountryOfOrigin, _cacheManager);

                            if (countryCode == null)
                            {
                                AddMessage("InvalidCountryOfOrigin", supplierDTO.CountryOfOrigin);
                                return false;
                            }


                            stockItemSupplierNL.CountryOfOrigin = countryCode;

                        }
                    }
                }
            }

            if (supplierDTO.SupplierListPrice.HasValue)
                stockItemSupplierNL.ListPrice = (Decimal)supplierDTO.SupplierListPrice.Value;
            if (supplierDTO.ListPriceExpiryDate.HasValue)
            {
                if ((stockItemSupplierNL.ListPriceExpiryDate != supplierDTO.ListPriceExpiryDate.Value))
                    stockItemSupplierNL.ListPriceExpiryDate = supplierDTO.ListPriceExpiryDate.Value;
            }
            if (supplierDTO.LeadTime.HasValue)
            {
                if ((Int16)supplierDTO.LeadTime.Value != stockItemSupplierNL.LeadTime)
                    stockItemSupplierNL.LeadTime = (Int16)supplierDTO.LeadTime.Value;
            }

            // Lead time unit and price source errors set isValid to false but do not return, so
            // the remaining fields are still applied. An unknown supplier, a hidden account or a
            // bad country return at once instead.
            if (!SetLeadTimeUnit(stockItemSupplierNL, supplierDTO))
            {
                AddMessage((StockDto)ObjBeingValidated, "SupplierValidator.InvalidLeadTimeUnit", new List<String> { supplierDTO.LeadTimeUnit });
                isValid = false;
            }

            if (supplierDTO.LastOrderPrice.HasValue)
                stockItemSupplierNL.LastBuyingPrice = (Decimal)supplierDTO.LastOrderPrice.Value;

            // A missing price source defaults to LastBuyingPrice and is written back to the DTO.
            // The match below is exact and case-sensitive.
            if (supplierDTO.PriceSource == null)
                supplierDTO.PriceSource = "LastBuyingPrice";

            switch (supplierDTO.PriceSource)
            {
                case "LastBuyingPrice":
                {
                    stockItemSupplierNL.PricingSource = PricingSourceEnum.EnumPricingSourceLastBuyingPrice;
                    break;
                }
                case "ListPrice":
                {
                    stockItemSupplierNL.PricingSource = PricingSourceEnum.EnumPricingSourceListPrice;
                    break;
                }
                default:
                {
                    AddMessage((StockDto)ObjBeingValidated, "SupplierValidator.InvalidPriceSource", new List<String> { supplierDTO.PriceSource });
                    isValid = false;
                    break;
                }
            }

            // New entries are added to the item. The first entry on an item with no suppliers
            // becomes preferred.
            if (stockItemSupplierNL.IsNew)
            {
                if (stockItem.Suppliers.Count == 0)
                {
                    stockItemSupplierNL.Preferred = true;
                }

                stockItem.Suppliers.Add(stockItemSupplierNL);
            }
            stockItemSupplierNL.Dispose();
            stockItemSupplierNL = null;

            return isValid;
        }

        /// <summary>
        /// An empty DTO unit leaves the current unit unchanged. Parsing is also skipped when the
        /// DTO value equals the current unit's name with "Enum" removed.
        /// </summary>
        private bool SetLeadTimeUnit(StockItemSupplier stockItemSupplier, SuppliersDTO supplierDTO)
        {
            if (!String.IsNullOrEmpty(supplierDTO.LeadTimeUnit))
            {
                if ((GetEnumDescription(stockItemSupplier.LeadTimeUnit) ?? "") != (supplierDTO.LeadTimeUnit ?? ""))
                {
                    TimeUnitEnum result;
                    // The DTO value is prefixed with "EnumTimeUnit" and parsed as a member name. A
                    // name that matches no member returns false, which the caller reports as
                    // InvalidLeadTimeUnit.
                    if (Enum.TryParse("EnumTimeUnit" + supplierDTO.LeadTimeUnit, out result))
                    {
                        stockItemSupplier.LeadTimeUnit = result;
                        return true;
                    }
                    return false;
                }
            }
            return true;
        }

        /// <summary>
        /// Every occurrence of "Enum" is removed from the member name; a name such as EnumTimeUnitX
        /// would become TimeUnitX.
        /// </summary>
        public string GetEnumDescription(TimeUnitEnum value)
        {
            string desc = value.ToString().Replace("Enum", string.Empty);
            return desc;
        }
    }
}
