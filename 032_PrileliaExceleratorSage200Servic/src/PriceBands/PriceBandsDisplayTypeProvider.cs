/*
 * Stores one side-by-side flag and maps it to a price band input type: true gives SideBySide, and
 * false or never set gives ListType.
 */
using System;

namespace Prilelia.Excelerator.Sage200.Services.PriceBands
{
    public class PriceBandsDisplayTypeProvider
    {
        private bool _useSideBySide;

        public PriceBandInputType GetInputType()
        {
            return _useSideBySide ? PriceBandInputType.SideBySide : PriceBandInputType.ListType;
        }

        public void SetInputType(Boolean useSideBySide)
        {
            _useSideBySide = useSideBySide;
        }
    }
}
