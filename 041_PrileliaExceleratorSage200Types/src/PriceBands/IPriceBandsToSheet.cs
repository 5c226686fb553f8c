/*
 * Contract for writing price band DTOs to a sheet: reset it, put a whole list, or put one DTO at
 * an index.
 */
using Prilelia.Sage200.Finance.Server.Types.PriceBook;
using System.Collections.Generic;

namespace Prilelia.Excelerator.Sage200.Types.PriceBands
{
    public interface IPriceBandsToSheet
    {
        void Reset();
        void PutPriceBands(List<PriceBandsDTO> priceBands);
        void PutPriceBandsOnTheSheet(int index, PriceBandsDTO dto);
    }
}
