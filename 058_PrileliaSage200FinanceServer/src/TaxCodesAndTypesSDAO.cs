/*
 * Reads Sage 200 tax codes through TaxCodes collections made by a factory, and turns them into
 * DTOs, yes/no checks or single TaxCode objects. GetTaxCodes narrows a fresh collection with
 * ECTerms filters chosen by a TaxCodeFilter and the IncludeReverseCharge flag, then maps each
 * entry to a TaxCodeDTO. Single lookups go by numeric Code or by Name, optionally through a
 * company-level cache whose loader is the uncached string lookup. InternalGetTaxCode combines a
 * short code and a name from an ITaxCode, and throws TaxCodeMismatchException when both are given
 * but point at different tax codes. Tax types come from TaxTypeEnum and are built once per
 * instance.
 */
using Prilelia.DTO.Base;
using Prilelia.DTO.Base.Interfaces;
using Prilelia.Sage200.Finance.Server.Types;
using Prilelia.Sage200.Server.Core;
using Prilelia.Sage200.Types.DAO;
using System;
using System.Collections.Generic;
using System.Linq;
using Sage.Accounting.TaxModule;
using Sage.Accounting;

namespace Prilelia.Sage200.Finance.Server
{
    public class TaxCodesAndTypesSDAO : SageDAOBase, ITaxCodesAndTypesSDAO
    {
        /// <summary>
        /// Filled on the first GetTaxTypes call and handed back as the same list afterwards, so a
        /// caller that changes the list changes what later calls see.
        /// </summary>
        private List<CodeAndNameDTO> _taxTypes;
        /// <summary>
        /// Overwritten by every GetTaxCodesObject call; the lookup methods work on the returned
        /// instance through locals of the same name, not through this field.
        /// </summary>
        private TaxCodes _taxCodes;

        /// <summary>
        /// Left at true, CreateTaxCodes adds none of its extra ECTerms filters; set to false, every
        /// one of the four filter cases adds reverse-charge terms.
        /// </summary>
        public bool IncludeReverseCharge { get; set; } = true;

        public TaxCodesAndTypesSDAO(IDAOServiceAggregate daoServiceAggregate) : base(daoServiceAggregate) {}

        public List<TaxCodeDTO> GetTaxCodes(TaxCodeFilter taxCodeFilter)
        {
            // Code is cast to int, and URN comes from the primary key through Convert.ToInt64,
            // which throws if the key value can't be converted.
            var tcDTOs = CreateTaxCodes(taxCodeFilter).Cast<TaxCode>()
                .Select(taxCode => new TaxCodeDTO
                {
                    Code = (int)taxCode.Code,
                    Name = taxCode.Name,
                    Rate = taxCode.Rate,
                    URN = Convert.ToInt64(taxCode.PrimaryKey.Value)
                })
                .ToList();
                        
            return tcDTOs;
        }

        /// <summary>
        /// Starts from an unfiltered collection and adds equality filters on ECTerms; how several
        /// filters on one field combine is left to the Sage query. A TaxCodeFilter value outside
        /// these four cases returns the collection with no filters.
        /// </summary>
        private TaxCodes CreateTaxCodes(TaxCodeFilter taxCodeFilterValue)
        {
            TaxCodes _taxCodes = GetTaxCodesObject();
            _taxCodes.Query.Filters.Clear();

            switch (taxCodeFilterValue)
            {
                case TaxCodeFilter.SaleLedgerOnly:
                    // UK SO/IV taxcode:
                    _taxCodes.Query.Filters.Add(new Sage.ObjectStore.Filter("ECTerms", Sage.Common.Data.FilterOperator.Equal, EcTermsEnum.NonEcCustomer));
                    _taxCodes.Query.Filters.Add(new Sage.ObjectStore.Filter("ECTerms", Sage.Common.Data.FilterOperator.Equal, EcTermsEnum.BothNonEcCustomerAndSupplier));
                    _taxCodes.Query.Filters.Add(new Sage.ObjectStore.Filter("ECTerms", Sage.Common.Data.FilterOperator.Equal, EcTermsEnum.NonEcSuplierRevChargeEDI));
                    if (!IncludeReverseCharge)
                    {
                        _taxCodes.Query.Filters.Add(new Sage.ObjectStore.Filter("ECTerms", Sage.Common.Data.FilterOperator.Equal, EcTermsEnum.NonEcSupplierReversed));
                    }
                    break;

                case TaxCodeFilter.PurchaseLedgerOnly:
                    // UK PO/PC taxcode:
                    _taxCodes.Query.Filters.Add(new Sage.ObjectStore.Filter("ECTerms", Sage.Common.Data.FilterOperator.Equal, EcTermsEnum.EcMemberCustomer));
                    _taxCodes.Query.Filters.Add(new Sage.ObjectStore.Filter("ECTerms", Sage.Common.Data.FilterOperator.Equal, EcTermsEnum.EcMemberCustomerAndProvidedViaEDI));
                    _taxCodes.Query.Filters.Add(new Sage.ObjectStore.Filter("ECTerms", Sage.Common.Data.FilterOperator.Equal, EcTermsEnum.NonEcSupplierReversed));
                    if (!IncludeReverseCharge)
                    {
                        _taxCodes.Query.Filters.Add(new Sage.ObjectStore.Filter("ECTerms", Sage.Common.Data.FilterOperator.Equal, EcTermsEnum.NonEcSuplierRevChargeEDI));
                    }
                    break;

                // With IncludeReverseCharge left true, this case adds nothing, so the query stays
                // unfiltered.
                case TaxCodeFilter.UseDefinedSage200Rate:
                    if (!IncludeReverseCharge)
                    {
                        _taxCodes.Query.Filters.Add(new Sage.ObjectStore.Filter("ECTerms", Sage.Common.Data.FilterOperator.Equal, EcTermsEnum.NonEcSupplierReversed));
                        _taxCodes.Query.Filters.Add(new Sage.ObjectStore.Filter("ECTerms", Sage.Common.Data.FilterOperator.Equal, EcTermsEnum.NonEcSuplierRevChargeEDI));
                    }
                    break;

                case TaxCodeFilter.Both:
                    // UK SO/IV taxcode:
                    _taxCodes.Query.Filters.Add(new Sage.ObjectStore.Filter("ECTerms", Sage.Common.Data.FilterOperator.Equal, EcTermsEnum.EcMemberCustomer));
                    _taxCodes.Query.Filters.Add(new Sage.ObjectStore.Filter("ECTerms", Sage.Common.Data.FilterOperator.Equal, EcTermsEnum.EcMemberCustomerAndProvidedViaEDI));
                    _taxCodes.Query.Filters.Add(new Sage.ObjectStore.Filter("ECTerms", Sage.Common.Data.FilterOperator.Equal, EcTermsEnum.NonEcCustomer));
                    _taxCodes.Query.Filters.Add(new Sage.ObjectStore.Filter("ECTerms", Sage.Common.Data.FilterOperator.Equal, EcTermsEnum.BothNonEcCustomerAndSupplier));
                    if (!IncludeReverseCharge)
                    {
                        _taxCodes.Query.Filters.Add(new Sage.ObjectStore.Filter("ECTerms", Sage.Common.Data.FilterOperator.Equal, EcTermsEnum.NonEcSupplierReversed));
                        _taxCodes.Query.Filters.Add(new Sage.ObjectStore.Filter("ECTerms", Sage.Common.Data.FilterOperator.Equal, EcTermsEnum.NonEcSuplierRevChargeEDI));
                    }
                    break;
            }

            return _taxCodes;
        }

        public List<CodeAndNameDTO> GetTaxTypes()
        {
            if (_taxTypes == null)
            {
                // Cast<int> needs int as the enum's underlying type. TrimStart strips any leading
                // run of the characters T, a, x, y, p and e rather than an exact prefix, so a
                // member named like TaxTypeStandard yields Standard.
                _taxTypes = Enum.GetValues(typeof(TaxTypeEnum)).Cast<int>()
                    .Select(taxType =>
                        new CodeAndNameDTO
                        {
                            Code = taxType.ToString(),
                            Name = Enum.GetName(typeof(TaxTypeEnum), taxType).TrimStart("TaxType".ToCharArray())
                        }
                    )
                    .ToList();
            }
            return _taxTypes;
        }

        /// <summary>
        /// Loads the whole filtered list and scans it in order, returning false when the list is
        /// empty.
        /// </summary>
        public bool IsTaxCodeExist(short code, TaxCodeFilter taxCodeFilterValue)
        {
            var result = GetTaxCodes(taxCodeFilterValue);

            foreach (var taxCode in result)
            {
                // The short becomes text and then a double through the Visual Basic runtime before
                // an int-to-double comparison, so code 5 becomes 5.0 and matches a DTO whose Code
                // is 5.
                if (taxCode.Code == Microsoft.VisualBasic.CompilerServices.Conversions.ToDouble(code.ToString()))
                    return true;
            }

            return false;
        }

        public bool IsTaxTypeExist(int type)
        {
            var result = GetTaxTypes();

            foreach (var taxType in result)
            {
                // Compares decimal text against the cached list, so type 2 matches a tax type
                // whose Code is "2", with no database call.
                if ((taxType.Code ?? "") == (type.ToString() ?? ""))
                    return true;
            }

            return false;
        }

        public TaxCode GetTaxCode(string code, ICacheManager cacheManager)
        {
            if (cacheManager != null)
            {
                var isCacheUsed = false;
                // The cache is company level, named TaxCodeByCodeCache and keyed by the raw code;
                // on a miss the uncached string overload loads the item. The isCacheUsed flag the
                // call sets is not read.
                return (TaxCode)cacheManager.GetCacheItem(CacheLevel.CompanyLevel, "TaxCodeByCodeCache", code, new Func<string, object>(GetTaxCode), ref isCacheUsed);
            }

            return GetTaxCode(code);
        }

        public TaxCode GetTaxCode(string code)
        {
            // Text that parses as a short, such as "12", goes to the Code lookup; anything else,
            // such as a code with letters, is matched against Name.
            if (short.TryParse(code, out short taxCode)) { return (GetTaxCode(taxCode)); }  // In cases where the code given is a string

            TaxCodes _taxCodes = GetTaxCodesObject();
            _taxCodes.Query.Filters.Add(new Sage.ObjectStore.Filter("Name", code));
            _taxCodes.Find();
            // Gives the first match, or null when nothing is found.
            return _taxCodes.IsEmpty ? null : _taxCodes.First;
        }

        public TaxCode GetTaxCode(short code, ICacheManager cacheManager)
        {
            if (cacheManager != null)
            {
                var isCacheUsed = false;
                // The short is cached under its text form and loaded through GetTaxCode(string),
                // which parses it back, so 7 is stored as "7" and fetched by Code 7.
                return (TaxCode)cacheManager.GetCacheItem(CacheLevel.CompanyLevel, "TaxCodeByShortCache", code.ToString(), new Func<string, object>(GetTaxCode), ref isCacheUsed);
            }

            return GetTaxCode(code);
        }

        public TaxCode GetTaxCode(short code)
        {
            TaxCodes _taxCodes = GetTaxCodesObject();
            _taxCodes.Query.Filters.Add(new Sage.ObjectStore.Filter("Code", code));
            _taxCodes.Find();
            TaxCode retTaxCode = _taxCodes.IsEmpty ? null : _taxCodes.First;

            return retTaxCode;
        }

        /// <summary>
        /// Unlike GetTaxCode(string), the text is never parsed as a number, so "12" is searched
        /// only as a Name.
        /// </summary>
        public TaxCode GetTaxCodeByName(string taxCodeName)
        {
            TaxCodes _taxCodes = GetTaxCodesObject();
            _taxCodes.Query.Filters.Add(new Sage.ObjectStore.Filter("Name", taxCodeName));
            _taxCodes.Find();
            TaxCode retTaxCode = _taxCodes.IsEmpty ? null : _taxCodes.First;

            return retTaxCode;
        }

        private TaxCodes GetTaxCodesObject()
        {
            // A new collection on each call keeps filters from one query out of the next.
            _taxCodes = TaxCodesFactory.Factory.CreateNew();
            _taxCodes.Query.Filters.Clear();
            return _taxCodes;
        }

        #region UK Sage200 TaxCode GET


        public TaxCode GetTaxCode(ITaxCode dto, ICacheManager cacheManager)
        {
            return InternalGetTaxCode(dto, cacheManager);
        }

        public TaxCode GetTaxCode(ITaxCode dto)
        {
            return InternalGetTaxCode(dto);
        }

        /// <summary>
        /// Either property may be set; with neither set the result is null.
        /// </summary>
        private TaxCode InternalGetTaxCode(ITaxCode dto, ICacheManager cacheManager = null)
        {
            // Obtain the taxcode by the ShortCode first
            TaxCode taxCode = null;
            if (dto.TaxCodeShort != null)
            {
                // With a null cacheManager this goes straight to the database lookup.
                taxCode = GetTaxCode(dto.TaxCodeShort.Value, cacheManager);
                if (taxCode == null)
                {
                    // A short code that finds nothing ends the lookup with null, even when a name
                    // is also given.
                    return taxCode;
                }
            }

            if (!string.IsNullOrWhiteSpace(dto.TaxCode))
            {
                // If not found with the shortcode lookup by the code
                if (taxCode != null)
                {
                    // Check that the taxcode code and taxcodeshort match the same taxcode
                    if (taxCode.Name != dto.TaxCode)
                    {
                        // Raised when the short code and the name refer to different tax codes,
                        // rather than silently preferring one.
                        throw new TaxCodeMismatchException();
                    }
                }
                else
                {
                    // This path also accepts numeric text, which GetTaxCode(string) treats as a
                    // code instead of a name.
                    taxCode = GetTaxCode(dto.TaxCode, cacheManager);
                }
            }

            if (taxCode == null) { return taxCode; }

            return taxCode;
        }

        #endregion UK Sage200 TaxCode GET

    }



    /// <summary>
    /// Carries no message or inner exception; InternalGetTaxCode throws it on a short-code and name
    /// mismatch.
    /// </summary>
    [Serializable]
    public class TaxCodeMismatchException : Exception
    {
        public TaxCodeMismatchException() : base() { }
    }
}
