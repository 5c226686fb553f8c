/*
 * Validates an incoming stock DTO and copies its analysis-related fields onto the Sage stock item
 * it wraps: default nominal codes, stock-take cycle, legislative flags, search categories, the
 * twenty analysis codes and country of origin. InternalValidate runs these populate steps in a
 * fixed order, each writing straight into the StockItem taken from the DTO's SageObject and
 * reporting problems through AddMessage. A failing step does not stop the later steps, so every
 * problem is reported in one pass, and the overall result is false if any step failed. Lookups go
 * through the injected country and nominal DAOs, the shared stock DAO and the base class's
 * CacheManager.
 */
using System;
using System.Linq;
using Prilelia.Sage200.Finance.Server;
using Prilelia.Sage200.Finance.Server.NominalLedger;
using Prilelia.Sage200.Finance.Server.Types;
using Prilelia.Sage200.Server.Types;
using Sage.Accounting.Common;
using Sage.Accounting.PersistentObjects;
using Sage.Accounting.Stock;
using Sage.Accounting.SystemManager;

namespace Prilelia.Sage200.Stock.Server.Validation
{
    /// <summary>
    /// The stock server DAO and system values provider are handed to the base class; this class
    /// only adds the country and nominal lookups.
    /// </summary>
    public class AnalysisValidator : StockBaseValidator
    {
        /// <summary>
        /// Used only by PopulateCountryOfOrigin to resolve a country code to a Sage country object.
        /// </summary>
        private ICountrySDAO _countrySDAO;
        /// <summary>
        /// Used only by GetNominalCode to resolve an account reference, cost centre and department
        /// to a Sage nominal code.
        /// </summary>
        private INominalAccountSDAO _nominalAccountSDAO;

        /// <summary>
        /// Builds the mapping key for an analysis slot, so index 7 becomes "AnalysisCode7" when
        /// ValidateAnalysisCode fetches the mapping.
        /// </summary>
        private const string AnalysisCodeFormat = "AnalysisCode{0}";

        public AnalysisValidator(IValidatorServiceAggregate validatorServiceAggregate, StockServerDAO stockServerDAO, IStockSystemValuesProvider stockSystemValuesProvider, ICountrySDAO countrySDAO, INominalAccountSDAO nominalAccountSDAO)
            : base(validatorServiceAggregate, stockServerDAO, stockSystemValuesProvider)
        {
            _countrySDAO = countrySDAO;
            _nominalAccountSDAO = nominalAccountSDAO;
        }

        /// <summary>
        /// Component BOM items are accepted unchanged, and none of their analysis fields are
        /// copied.
        /// </summary>
        protected override bool InternalValidate(StockDto objectToValidate)
        {
            bool retVal = true;

            StockItem stockitem = (StockItem)objectToValidate.SageObject;

            if (stockitem.BOMItemType == BOMItemTypeEnum.Component)
            {
                return retVal;
            }

            // Every populate call runs even after an earlier one fails, so all messages are
            // gathered together; retVal only ever moves from true to false.
            try
            {
                if (!PopulateDefaultNominalCodes(stockitem, objectToValidate))
                {
                    retVal = false;
                }

                if (!PopulateStockTakeCycle(stockitem, objectToValidate))
                {
                    retVal = false;
                }

                if (!PopulateLegislativeInformation(stockitem, objectToValidate))
                {
                    retVal = false;
                }

                if (!PopulateSearchCategories(stockitem, objectToValidate))
                {
                    retVal = false;
                }

                if (!PopulateAnalysisCodes(stockitem, objectToValidate))
                {
                    retVal = false;
                }

                if (!PopulateCountryOfOrigin(stockitem, objectToValidate))
                {
                    retVal = false;
                }

                return retVal;
            }
            catch (Sage.Accounting.Exceptions.SageAccountingException ex)
            {
                // A SageAccountingException from any step stops the remaining steps; its message
                // is kept as a validation message rather than propagated.
                AddMessage(ex.Message);
                return false;
            }
        }

        /// <summary>
        /// Returns true when the field is left alone or set; false only when a value is given but
        /// not allowed or not found.
        /// </summary>
        private bool PopulateCountryOfOrigin(StockItem stockItem, StockDto objectToValidate)
        {
            

                // Under this version and country combination the DTO must leave the country of
                // origin blank; a blank or null value passes and nothing is written to the item.
                if (SageVersionProvider.SageBuildVersion < 35 &&
                    SageVersionProvider.SageVersion < 20 &&
                    !_stockSystemValuesProvider.IsIrishCountryCode())
                {
                    if (!String.IsNullOrWhiteSpace(objectToValidate.CountryOfOrigin))
                    {
                        AddMessage("NotAllowedCountryOfOrigin");
                        return false;
                    }
                    return true;
                }



                // A null DTO value means no change. Otherwise the value, with trailing spaces
                // removed, is compared with the item's current code, so "GB " against an existing
                // "GB" counts as unchanged and nothing is looked up.
                if (objectToValidate.CountryOfOrigin != null &&
                    ((objectToValidate.CountryOfOrigin.TrimEnd() ?? "") != (stockItem.CountryOfOrigin.Code ?? "")))
                {
                // A value made only of spaces clears the country by assigning a newly created,
                // empty country code object.
                if (string.IsNullOrEmpty(objectToValidate.CountryOfOrigin.TrimEnd()))
                {
                    ((IStockItemEditable) stockItem).CountryOfOrigin = CountryCodeFactory.Factory.CreateNew();
                    return true;
                }

                // The untrimmed DTO value is what is passed to the lookup and quoted in the error
                // message.
                var country = _countrySDAO.GetCounty(objectToValidate.CountryOfOrigin, CacheManager);
                    if (country == null)
                    {
                        AddMessage("InvalidCountryOfOrigin", objectToValidate.CountryOfOrigin);
                        return false;
                    }
                    ((IStockItemEditable) stockItem).CountryOfOrigin = country;
                }
            


            return true;
        }

        /// <summary>
        /// Each of the twenty slots is handled on its own: an unchanged slot is skipped, an invalid
        /// slot is reported and left as it was, and a valid changed slot is written. Any single
        /// failure makes the result false, but the remaining slots are still processed.
        /// AnalysisCodes on the DTO must not be null.
        /// </summary>
        private bool PopulateAnalysisCodes(StockItem stockItem, StockDto objectToValidate)
        {
            bool retVal = true;

            for (int i = 1; i <= 20; i++)
            {
                string dtoAnalysisValue = null;

                var analysisCodes = objectToValidate.AnalysisCodes;

                // This first switch only reads the matching DTO and item properties; continue
                // moves on to the next index when IsAnalysisCodeChanged reports no change.
                switch (i)
                {
                    case 1:
                        if (!IsAnalysisCodeChanged(analysisCodes.AnalysisCode1, stockItem.AnalysisCode1))
                        {
                            continue;
                        }
                    dtoAnalysisValue = analysisCodes.AnalysisCode1;

                    break;

                    case 2:
                        if (!IsAnalysisCodeChanged(analysisCodes.AnalysisCode2, stockItem.AnalysisCode2))

                        {
                            continue;
                        }
                    dtoAnalysisValue = analysisCodes.AnalysisCode2; 
                    break;

                    case 3:
                        if (!IsAnalysisCodeChanged(analysisCodes.AnalysisCode3, stockItem.AnalysisCode3))
                        {
                            continue;
                        }
                    dtoAnalysisValue = analysisCodes.AnalysisCode3; 
                    break;

                    case 4:
                        if (!IsAnalysisCodeChanged(analysisCodes.AnalysisCode4, stockItem.AnalysisCode4))
                        {
                            continue;
                        }
                    dtoAnalysisValue = analysisCodes.AnalysisCode4; 
                    break;

                    case 5:
                        if (!IsAnalysisCodeChanged(analysisCodes.AnalysisCode5, stockItem.AnalysisCode5))
                        {
                            continue;
                        }
                    dtoAnalysisValue = analysisCodes.AnalysisCode5; 
                    break;

                    case 6:
                        if (!IsAnalysisCodeChanged(analysisCodes.AnalysisCode6, stockItem.AnalysisCode6))
                        {
                            continue;
                        }
                    dtoAnalysisValue = analysisCodes.AnalysisCode6; 
                    break;

                    case 7:
                        if (!IsAnalysisCodeChanged(analysisCodes.AnalysisCode7, stockItem.AnalysisCode7))
                        {
                            continue;
                        }
                    dtoAnalysisValue = analysisCodes.AnalysisCode7; 
                    break;

                    case 8:
                        if (!IsAnalysisCodeChanged(analysisCodes.AnalysisCode8, stockItem.AnalysisCode8))
                        {
                            continue;
                        }
                    dtoAnalysisValue = analysisCodes.AnalysisCode8; 
                    break;

                    case 9:
                        if (!IsAnalysisCodeChanged(analysisCodes.AnalysisCode9, stockItem.AnalysisCode9))
                        {
                            continue;
                        }
                    dtoAnalysisValue = analysisCodes.AnalysisCode9; 
                    break;

                    case 10:
                        if (!IsAnalysisCodeChanged(analysisCodes.AnalysisCode10, stockItem.AnalysisCode10))
                        {
                            continue;
                        }
                    dtoAnalysisValue = analysisCodes.AnalysisCode10; 
                    break;

                    case 11:
                        if (!IsAnalysisCodeChanged(analysisCodes.AnalysisCode11, stockItem.AnalysisCode11))
                        {
                            continue;
                        }
                    dtoAnalysisValue = analysisCodes.AnalysisCode11; 
                    break;

                    case 12:
                        if (!IsAnalysisCodeChanged(analysisCodes.AnalysisCode12, stockItem.AnalysisCode12))
                        {
                            continue;
                        }
                    dtoAnalysisValue = analysisCodes.AnalysisCode12; 
                    break;

                    case 13:
                        if (!IsAnalysisCodeChanged(analysisCodes.AnalysisCode13, stockItem.AnalysisCode13))
                        {
                            continue;
                        }
                    dtoAnalysisValue = analysisCodes.AnalysisCode13; 
                    break;

                    case 14:
                        if (!IsAnalysisCodeChanged(analysisCodes.AnalysisCode14, stockItem.AnalysisCode14))
                        {
                            continue;
                        }
                    dtoAnalysisValue = analysisCodes.AnalysisCode14; 
                    break;

                    case 15:
                        if (!IsAnalysisCodeChanged(analysisCodes.AnalysisCode15, stockItem.AnalysisCode15))
                        {
                            continue;
                        }
                    dtoAnalysisValue = analysisCodes.AnalysisCode15; 
                    break;

                    case 16:
                        if (!IsAnalysisCodeChanged(analysisCodes.AnalysisCode16, stockItem.AnalysisCode16))
                        {
                            continue;
                        }
                    dtoAnalysisValue = analysisCodes.AnalysisCode16; 
                    break;

                    case 17:
                        if (!IsAnalysisCodeChanged(analysisCodes.AnalysisCode17, stockItem.AnalysisCode17))
                        {
                            continue;
                        }
                    dtoAnalysisValue = analysisCodes.AnalysisCode17; 
                    break;

                    case 18:
                        if (!IsAnalysisCodeChanged(analysisCodes.AnalysisCode18, stockItem.AnalysisCode18))
                        {
                            continue;
                        }
                    dtoAnalysisValue = analysisCodes.AnalysisCode18; 
                    break;

                    case 19:
                        if (!IsAnalysisCodeChanged(analysisCodes.AnalysisCode19, stockItem.AnalysisCode19))
                        {
                            continue;
                        }
                    dtoAnalysisValue = analysisCodes.AnalysisCode19; 
                    break;

                    case 20:
                        if (!IsAnalysisCodeChanged(analysisCodes.AnalysisCode20, stockItem.AnalysisCode20))
                        {
                            continue;
                        }
                    dtoAnalysisValue = analysisCodes.AnalysisCode20; 
                    break;
                }

                // The value goes in by ref and the written value is whatever comes back after
                // validation.
                if (!ValidateAnalysisCode(i, ref dtoAnalysisValue))
                {
                    retVal = false;
                    continue;
                }

                // This second switch writes the checked value to the matching item property. An
                // empty string passes validation, so it clears the slot.
                switch (i)
                {
                    case 1:
                    stockItem.AnalysisCode1 = dtoAnalysisValue;
                        break;

                    case 2:
                        stockItem.AnalysisCode2 = dtoAnalysisValue;
                        break;

                    case 3:
                        stockItem.AnalysisCode3 = dtoAnalysisValue;
                        break;

                    case 4:
                        stockItem.AnalysisCode4 = dtoAnalysisValue;
                        break;

                    case 5:
                        stockItem.AnalysisCode5 = dtoAnalysisValue;
                        break;

                    case 6:
                        stockItem.AnalysisCode6 = dtoAnalysisValue;
                        break;

                    case 7:
                        stockItem.AnalysisCode7 = dtoAnalysisValue;
                        break;

                    case 8:
                        stockItem.AnalysisCode8 = dtoAnalysisValue;
                        break;

                    case 9:
                        stockItem.AnalysisCode9 = dtoAnalysisValue;
                        break;

                    case 10:
                        stockItem.AnalysisCode10 = dtoAnalysisValue;
                        break;

                    case 11:
                        stockItem.AnalysisCode11 = dtoAnalysisValue;
                        break;

                    case 12:
                        stockItem.AnalysisCode12 = dtoAnalysisValue;
                        break;

                    case 13:
                        stockItem.AnalysisCode13 = dtoAnalysisValue;
                        break;

                    case 14:
                        stockItem.AnalysisCode14 = dtoAnalysisValue;
                        break;

                    case 15:
                        stockItem.AnalysisCode15 = dtoAnalysisValue;
                        break;

                    case 16:
                        stockItem.AnalysisCode16 = dtoAnalysisValue;
                        break;

                    case 17:
                        stockItem.AnalysisCode17 = dtoAnalysisValue;
                        break;

                    case 18:
                        stockItem.AnalysisCode18 = dtoAnalysisValue;
                        break;

                    case 19:
                        stockItem.AnalysisCode19 = dtoAnalysisValue;
                        break;

                    case 20:
                        stockItem.AnalysisCode20 = dtoAnalysisValue;
                        break;
                }
            }

            return retVal;
        }

        /// <summary>
        /// Public check for a single slot. An index outside 1 to 20 throws rather than returning
        /// false, while bad values return false with a message.
        /// </summary>
        public bool ValidateAnalysisCode(int index, ref string analysisCodeValue)
        {
            String analysisCode = String.Format(AnalysisCodeFormat, index);

            if (index > 20 || index < 1)
            {
                throw new Exception("Invalid analysis code index");
            }

            // A null or empty value is always accepted, before any mapping lookup, so clearing a
            // slot never needs a mapping.
            if (String.IsNullOrEmpty(analysisCodeValue))
            {
                return true;
            }

            // A missing mapping for the slot means the code cannot be entered in that slot at all.
            AnalysisCodeMapping analysisCodeMapping = _stockServerDAO.GetAnalysisCodeMapping(analysisCode, CacheManager);

            if (analysisCodeMapping == null)
            {
                AddMessage("AnalysisValidator.CannotEnterAnalysisCode", index.ToString());
                return false;
            }

            // When overtyping is allowed, any text is accepted without checking the listed values.
            if (analysisCodeMapping.AnalysisCode.AllowOvertype)
            {
                return true;
            }

            // Otherwise the value must match one of the defined values exactly, using ordinal,
            // case-sensitive string equality. For example, with values NORTH and SOUTH, "north" is
            // rejected. The value is copied to a local before the Any lambda captures it, because
            // C# lambdas cannot capture a ref parameter.
            var tempAnalysisCode = analysisCodeValue;
            if (
                analysisCodeMapping.AnalysisCode.Values.Cast<AnalysisCodeValue>()
                    .Any(item => (item.Value ?? "") == (tempAnalysisCode ?? "")))
            {
                return true;
            }

            AddMessage("AnalysisValidator.InvalidAnalysisCode", analysisCodeValue);
            return false;
        }

        /// <summary>
        /// Null from the DTO means the slot was not supplied and is never treated as a change.
        /// Otherwise null and empty count as equal, so "" against a null item value is unchanged,
        /// while "A" against "B" is a change.
        /// </summary>
        private bool IsAnalysisCodeChanged(string dtoAnalysisValue, string sageAnalysisValue)
        {
            return dtoAnalysisValue != null && ((dtoAnalysisValue ?? "") != (sageAnalysisValue ?? ""));
        }

        /// <summary>
        /// Never fails. A missing period leaves the item's stock-take cycle as it is, and a
        /// supplied one is narrowed to short before assignment.
        /// </summary>
        private bool PopulateStockTakeCycle(StockItem stockItem, StockDto copyFrom)
        {
            if (copyFrom.StockTakeCyclePeriod.HasValue)
            {
                ((Sage.Accounting.PersistentStockItem) stockItem).StocktakeCyclePeriod = (short)copyFrom.StockTakeCyclePeriod.Value;
            }

            return true;
        }

        /// <summary>
        /// Entries whose category and value are both blank are dropped first. The remaining entries
        /// must fit into the item's search category slots and must either all name their category
        /// or none do. Named categories may appear only once. A null list leaves the item's
        /// categories untouched.
        /// </summary>
        private bool PopulateSearchCategories(StockItem stockItem, StockDto copyFrom)
        {
            bool retVal = true;

            if (copyFrom.SearchCategories != null)
            {
                // Both sides of the non-short-circuit | are always evaluated; an entry is kept if
                // either its category or its value is non-blank. The query is deferred, so each
                // Count() and the foreach below re-run the filter.
                var categoriesPassed =
                    (from x in copyFrom.SearchCategories
                        where !string.IsNullOrWhiteSpace(x.Category) | !string.IsNullOrWhiteSpace(x.Value)
                        select x);

                var categoriesWithCategoryName = (from x in categoriesPassed
                    where !string.IsNullOrWhiteSpace(x.Category)
                    select x);

                var allowedCategories = (StockItemSearchCatVals) ((IStockItemEditable) stockItem).SearchCategories;

                // if too many categories passed in compared to target then report an error
                if (categoriesPassed.Count() > allowedCategories.Count)
                {
                    AddMessage("AnalysisValidator.TooManySearchCategories", new[] { allowedCategories.Count.ToString(),
                        categoriesPassed.Count().ToString() });
                    return false;
                }

                // if categories with names passed in less than catgories passed in then report an error
                if (categoriesWithCategoryName.Count() > 0 &
                    categoriesWithCategoryName.Count() < categoriesPassed.Count())
                {
                    AddMessage("AnalysisValidator.AllSearchCategoriesGivenOrNone");
                    return false;
                }

                // The offset is the entry's position among the filtered entries.
                // PopulateItemSearch uses it only for unnamed entries, pairing the first unnamed
                // entry with the item's first category slot and so on; the count check above keeps
                // it within range.
                int offset = 0;
                foreach (var category in categoriesPassed)
                {
                    // do not allow more than one passed in category with the same name if given
                    if (
                        !string.IsNullOrWhiteSpace(category.Category) &&
                        categoriesPassed.Count(x => (x.Category ?? "") == (category.Category ?? "")) > 1)
                    {
                        AddMessage("AnalysisValidator.DuplicateSearchCategory", category.Category);
                        return false;
                    }
                    // try and populate record
                    if (!PopulateItemSearch(stockItem, category, allowedCategories, offset))
                    {
                        retVal = false;
                    }
                    offset++;
                }
            }
            return retVal;
        }

        /// <summary>
        /// A null Value means the entry changes nothing. Otherwise the target slot is found by
        /// category name, or by position when unnamed, and its search value is replaced by the
        /// matching allowed value.
        /// </summary>
        private bool PopulateItemSearch(StockItem stockItem, ItemSearchDTO searchCategory, StockItemSearchCatVals allowedCategories, int offset)
        {

            if (searchCategory.Value != null)
            {
                StockItemSearchCatVal itemSearchValue;

                if (string.IsNullOrWhiteSpace(searchCategory.Category))
                {
                    // For an unnamed entry the slot's category name is written back onto the DTO
                    // entry, so the error message below can name it.
                    itemSearchValue = allowedCategories[offset];
                    searchCategory.Category = itemSearchValue.SearchCategory.Name;
                }
                else
                {
                    // A named category is matched exactly against the names of the item's category
                    // slots; the first match is used.
                    itemSearchValue =
                        allowedCategories.Cast<StockItemSearchCatVal>()
                            .Where(s => (s.SearchCategory.Name ?? "") == (searchCategory.Category ?? ""))
                            .FirstOrDefault();

                    if (itemSearchValue == null)
                    {
                        AddMessage("AnalysisValidator.InvalidSearchCategory", searchCategory.Category);
                        return false;
                    }
                }


                // The trimmed value is compared with the slot's current search value name, so an
                // unchanged value does no lookup and makes no change.
                string searchvalue = searchCategory.Value.Trim();

                if ((searchvalue ?? "") != (itemSearchValue.SearchValue.Name ?? ""))
                {

                    if (string.IsNullOrEmpty(searchCategory.Value.Trim()))
                    {
                        // A blank value is looked up as the literal search value name "<NONE>"
                        // instead of an empty string.
                        searchvalue = "<NONE>";
                    }

                    SearchValues allowedSearchValues = itemSearchValue.SearchCategory.SearchValues;

                    SearchValue searchValue = null;

                    // Allowed values are matched by exact, case-sensitive name within the
                    // category's own search values.
                    foreach (SearchValue validSearchValue in allowedSearchValues)
                    {
                        if (validSearchValue.Name == searchvalue)
                        {
                            searchValue = validSearchValue;
                            break;
                        }
                    }

                    if (searchValue != null)
                    {
                        // After the slot's value is replaced, the stock item itself is flagged
                        // dirty, not just the child entry.
                        itemSearchValue.SearchValue = searchValue;
                        ((Sage.ObjectStore.MetaDataObject) stockItem).IsDirty = true;

                    }
                    else
                    {
                        AddMessage("AnalysisValidator.CannotFindSearchCategory", new[] { searchCategory.Value,
                            searchCategory.Category });
                        return false;
                    }
                }

            }

            return true;
        }

        /// <summary>
        /// Commodity code and weight are copied only when supplied. Each Y/N flag is checked by the
        /// base ValidateBooleanValue before it is applied, and after trimming and upper-casing only
        /// "Y" sets a flag true, so " y " is true while any other accepted value is false.
        /// </summary>
        private bool PopulateLegislativeInformation(StockItem stockItem, StockDto copyFrom)
        {
            bool retVal = true;

            if (!String.IsNullOrWhiteSpace(copyFrom.CommodityCode))
            {
                ((Sage.Accounting.PersistentStockItem) stockItem).CommodityCode = copyFrom.CommodityCode;
            }

            if (copyFrom.Weight.HasValue)
            {
                ((Sage.Accounting.PersistentStockItem) stockItem).Weight = (decimal)copyFrom.Weight.Value;
            }

            if (!String.IsNullOrWhiteSpace(copyFrom.UseSupplimentaryUnits))
            {
                // An invalid supplementary-units flag returns immediately, so the ratio and the
                // remaining flags are not processed. The later flags instead record a failure and
                // carry on.
                if (!ValidateBooleanValue(copyFrom.UseSupplimentaryUnits, "AnalysisValidator.UseSupplimentaryUnits"))
                {
                    return false;
                }
                ((Sage.Accounting.PersistentStockItem) stockItem).UsesSupplementaryUnit =
                    copyFrom.UseSupplimentaryUnits.Trim().ToUpper() == "Y";
            }


            // The test reads the item after the flag above has been applied, so a ratio sent
            // together with "Y" is stored, while a ratio for an item that does not use
            // supplementary units is ignored.
            if (((Sage.Accounting.PersistentStockItem)stockItem).UsesSupplementaryUnit && ((Sage.Accounting.PersistentStockItem)stockItem).UsesSupplementaryUnit)
            {
                if (copyFrom.SupplementaryUnitRatio.HasValue)
                {
                    stockItem.SupplementaryUnitConversionRatio = (decimal)copyFrom.SupplementaryUnitRatio.Value;
                }
            }

            if (!String.IsNullOrWhiteSpace(copyFrom.SuppressMassOnDeclaration))
            {
                if (!ValidateBooleanValue(copyFrom.SuppressMassOnDeclaration,
                    "AnalysisValidator.SupressMassOnDecleration"))
                {
                    retVal = false;
                }
                else
                {
                    ((Sage.Accounting.PersistentStockItem) stockItem).SuppressNetMass =
                        copyFrom.SuppressMassOnDeclaration.Trim().ToUpper() == "Y";
                }
            }

            if (!String.IsNullOrWhiteSpace(copyFrom.UseReverseChargeVATRules))
            {
                if (!ValidateBooleanValue(copyFrom.UseReverseChargeVATRules, "AnalysisValidator.UseReverseChargeVATRules"))
                {
                    retVal = false;
                }
                else
                {
                    ((Sage.Accounting.PersistentStockItem)stockItem).UsesRCV = copyFrom.UseReverseChargeVATRules.Trim().ToUpper() == "Y";
                }
            }

            if (!String.IsNullOrWhiteSpace(copyFrom.WEEEItem))
            {
                if (!ValidateBooleanValue(copyFrom.WEEEItem, "AnalysisValidator.WEEEItem"))
                {
                    retVal = false;
                }
                else
                {
                    ((Sage.Accounting.PersistentStockItem)stockItem).IsWEEEItem = copyFrom.WEEEItem.Trim().ToUpper() == "Y";
                }
            }

            return retVal;
        }

        /// <summary>
        /// Each of the four usages is handled independently, and a blank account reference leaves
        /// that usage's existing nominal code in place. All four DTO sub-objects must be non-null,
        /// since AccountReference is read from each one directly.
        /// </summary>
        private bool PopulateDefaultNominalCodes(StockItem stockItem, StockDto stockDto)
        {
            bool retVal = true;

            if (!string.IsNullOrWhiteSpace(stockDto.StockDefaultNominalCode.AccountReference))
            {
                if (!PopulateStockItemNominalCode(stockItem, stockDto.StockDefaultNominalCode,
                    NominalUsageTypeEnum.NominalUsageTypeStock))
                {
                    retVal = false;
                }
            }

            if (!string.IsNullOrWhiteSpace(stockDto.IssuesDefaultNominalCode.AccountReference))
            {
                if (!PopulateStockItemNominalCode(stockItem, stockDto.IssuesDefaultNominalCode,
                    NominalUsageTypeEnum.NominalUsageTypeIssues))
                {
                    retVal = false;
                }
            }

            if (!string.IsNullOrWhiteSpace(stockDto.RevenueDefaultNominalCode.AccountReference))
            {
                if (!PopulateStockItemNominalCode(stockItem, stockDto.RevenueDefaultNominalCode,
                    NominalUsageTypeEnum.NominalUsageTypeRevenue))
                {
                    retVal = false;
                }
            }

            if (!string.IsNullOrWhiteSpace(stockDto.AccruedReceiptsDefaultNominalCode.AccountReference))
            {
                if (!PopulateStockItemNominalCode(stockItem, stockDto.AccruedReceiptsDefaultNominalCode,
                    NominalUsageTypeEnum.NominalUsageTypeAccruedReceipts))
                {
                    retVal = false;
                }
            }

            return retVal;
        }

        /// <summary>
        /// Returns false only when the nominal code cannot be resolved. Otherwise it either updates
        /// the item's existing entry for this usage or adds a new entry.
        /// </summary>
        private bool PopulateStockItemNominalCode(StockItem stockItem, FinancialNominalAccountDTO nominalAccountDTO,
            NominalUsageTypeEnum usage)
        {
            // GetNominalCode normalises the DTO's null cost centre and department to empty strings
            // before lookup, so the error message below shows empty strings rather than nulls.
            Sage.Accounting.NominalLedger.NominalCode nominalCode = GetNominalCode(nominalAccountDTO);


            if (nominalCode == null)
            {
                AddMessage("AnalysisValidator.InvalidNominalAccount", new[] { nominalAccountDTO.AccountReference,
                    nominalAccountDTO.CostCentre, nominalAccountDTO.Department });

                return false;
            }

            StockItemNominalCode stockItemNominalCode = null;

            try
            {
                // The indexer looks up the item's entry for this usage; an
                // ArgumentOutOfRangeException here is taken to mean the item has no entry for it
                // yet.
                stockItemNominalCode = stockItem.NominalCodes[usage];


                Sage.Accounting.NominalLedger.NominalCode tempNominalCode = stockItemNominalCode.NominalCode;

                // Null and empty parts compare as equal, and the entry is reassigned only when the
                // reference, cost centre or department differs.
                if ((tempNominalCode.Reference ?? "") != (nominalCode.Reference ?? "") ||
                    (tempNominalCode.CostCentreCode ?? "") != (nominalCode.CostCentreCode ?? "") ||
                    (tempNominalCode.DepartmentCode ?? "") != (nominalCode.DepartmentCode ?? ""))
                {
                    stockItemNominalCode.NominalCode = nominalCode;
                }
            }
            catch (ArgumentOutOfRangeException)
            {
                // The entry is still null only when the lookup itself threw. In that case a new
                // entry is built with usage, code and owning item set, then added to the item's
                // collection.
                if (stockItemNominalCode == null)
                {
                    stockItemNominalCode = new StockItemNominalCode();

                    stockItemNominalCode.NominalUsageType = usage;

                    stockItemNominalCode.NominalCode = nominalCode;

                    stockItemNominalCode.Item = stockItem;

                    stockItem.NominalCodes.Add(stockItemNominalCode);
                }
            }

            return true;
        }

        /// <summary>
        /// Null cost centre and department are replaced with empty strings on the caller's DTO
        /// itself, then all three parts are trimmed. For example " 1001 ", null, null becomes
        /// "1001", "", "". AccountReference must not be null, which callers ensure by skipping
        /// blank references.
        /// </summary>
        private Sage.Accounting.NominalLedger.NominalCode GetNominalCode(
            FinancialNominalAccountDTO nominalAccountDTO)
        {
            if (nominalAccountDTO.CostCentre == null)
            {
                nominalAccountDTO.CostCentre = string.Empty;
            }

            if (nominalAccountDTO.Department == null)
            {
                nominalAccountDTO.Department = string.Empty;
            }

            NominalCodeDTO nominalCodeDTO = new NominalCodeDTO(nominalAccountDTO.AccountReference.Trim(),
                nominalAccountDTO.CostCentre.Trim(), nominalAccountDTO.Department.Trim());

            Sage.Accounting.NominalLedger.NominalCode nominalCode =
                _nominalAccountSDAO.FetchNominalCodeObject(nominalCodeDTO, CacheManager);

            // A null result from the DAO is passed through, and the caller reports it as an
            // invalid nominal account.
            if (nominalCode == null)
            {
                return null;
            }

            return nominalCode;
        }
    }
}
