/*
 * Holds one flag, set only from inside the assembly, that chooses side-by-side or list display.
 * The flag starts false, so list display is the default.
 */
using Prilelia.Excelerator.Interfaces;

namespace Prilelia.Excelerator.Sage200.PriceBands
{
    public class PriceBandsDisplayTypeProvider
    {
        private bool _useSideBySide;

        public DisplayType GetDisplayType()
        {
            return InternalGetDisplayType();
        }

        internal void SetDisplayType(bool useSideBySide)
        {
            _useSideBySide = useSideBySide;
        }

        private DisplayType InternalGetDisplayType()
        {
            if (_useSideBySide)
                return DisplayType.SideBySide;

            return DisplayType.ListType;
        }

    }
}
