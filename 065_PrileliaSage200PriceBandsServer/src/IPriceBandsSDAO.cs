/*
 * Declares the data-access contract for price bands: browse rows, code-and-name lookups for band
 * types and selling price terms, fetches by codes or by parameters, and operations that populate
 * and delete bands, plus the Reset inherited from IReset.
 */
using Prilelia.DTO.Base;
using Prilelia.DTO.Base.Interfaces;
using Prilelia.DTO.Base.Models;
using Prilelia.Sage200.Finance.Server.Types;
using Prilelia.Sage200.Finance.Server.Types.PriceBook;
using Prilelia.Sage200.Finance.Types.Browse;
using Sage.Accounting;
using Sage.Accounting.PriceBook;
using Sage.ObjectStore;
using System.Collections.Generic;

namespace Prilelia.Sage200.PriceBands.Server
{
    public interface IPriceBandsSDAO : IReset
    {
        IEnumerable<PriceBandBrowseDTO> GetPriceBandsBrowse(BrowseGetDataArgs dataArgs);
        IEnumerable<CodeAndNameDTO> GetPriceBandTypes();
        /// <summary>
        /// The bool return tells whether the code lookup succeeded, and the matching number comes
        /// back through the ref parameter.
        /// </summary>
        bool GetPriceBandType(string code, ref int value);
        PriceBand GetSagePriceBands(string name);
        IEnumerable<CodeAndNameDTO> GetSellingPriceTerms();
        bool GetSellingPriceTerm(string code, ref int value);
        List<PriceBandsDTO> GetPriceBandsForCodes(PriceBandsDataServiceArgs dataArgs);
        List<LinkedCustomerBrowseDTO> GetLinkedCustomeras();
        List<PriceBandsDTO> GetPriceBandsByParameters(PriceBandsDataServiceArgs dataArgs);

        List<PriceBandDeleteParameter> DeletePriceBands(List<PriceBandDeleteParameter> priceBands);
        void PopulatePriceBands(IEnumerable<PriceBandsDTO> priceBands);
        void DeletePriceBandDetails(PriceBand sagePriceBand);
    }


}
