using Prilelia.Excelerator.Sage200.Types.Interfaces;

namespace Prilelia.Excelerator.Sage200.TaxSettlement
{
    /// <summary>
    /// The tax settlement module has no print command and its server API no print, but its base
    /// takes an item print: this one prints nothing.
    /// </summary>
    public class TaxSettlementItemPrint : IItemPrint
    {
        public void PrintItems()
        {
        }
    }
}
