/*
 * Tax code and tax type data access. A single Sage TaxCode can be looked up by text code, numeric
 * code, name or ITaxCode DTO; apart from the name lookup, each of these has an overload that takes
 * an ICacheManager. The interface also lists codes and types for browsing and tests whether they
 * exist. IncludeReverseCharge is settable state on the instance, so calls on the same instance
 * share its value.
 */
using System.Collections.Generic;
using Prilelia.DTO.Base;
using Prilelia.DTO.Base.Interfaces;
using Prilelia.Sage200.Finance.Server.Types;
using Sage.Accounting.TaxModule;

namespace Prilelia.Sage200.Finance.Server
{
    public interface ITaxCodesAndTypesSDAO
    {
        /// <summary>
        /// Indicates whether to include reverse charge type in the dropdown
        /// </summary> 
        bool IncludeReverseCharge { get; set; }

        /// <inheritdoc/>
        TaxCode GetTaxCode(string code, ICacheManager cacheManager);

        /// <inheritdoc/>
        TaxCode GetTaxCode(string code);

        TaxCode GetTaxCode(short code);

        /// <inheritdoc/>
        TaxCode GetTaxCode(short code, ICacheManager cacheManager);

        /// <inheritdoc/>
        TaxCode GetTaxCode(ITaxCode dto);

        /// <inheritdoc/>
        TaxCode GetTaxCode(ITaxCode dto, ICacheManager cacheManager);

        /// <inheritdoc/>
        TaxCode GetTaxCodeByName(string taxCodeName);

        /// <inheritdoc/>
        List<TaxCodeDTO> GetTaxCodes(TaxCodeFilter taxCodeFilter);

        /// <inheritdoc/>
        List<CodeAndNameDTO> GetTaxTypes();

        /// <inheritdoc/>
        bool IsTaxCodeExist(short code, TaxCodeFilter taxCodeFilterValue);

        /// <inheritdoc/>
        bool IsTaxTypeExist(int type);
    }
}
