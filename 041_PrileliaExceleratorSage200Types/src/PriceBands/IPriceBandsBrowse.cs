/*
 * Browse contract for price bands, with a Factory delegate that builds an instance from a list of
 * price band strings.
 */
using Prilelia.Excelerator.Types.Interfaces;
using System.Collections.Generic;

namespace Prilelia.Excelerator.Sage200.Types.PriceBands
{
    public interface IPriceBandsBrowse: IBrowseExcelerator
    {
        public delegate IPriceBandsBrowse Factory(List<string> priceBands);
    }
}
