/*
 * Supplies ExceleratorFactory with the price band module, PriceBandsObjectBindings, built anew on
 * each read of the property.
 */
using Autofac;
using Prilelia.Excelerator.Sage200.PriceBands;
using Prilelia.Excelerator.Sage200.PriceBands.UI;
using Prilelia.Sage200.PriceBands.Server;

namespace Prilelia.Excelerator.Sage200.Standard.PriceBands
{
    public class Factory : ExceleratorFactory
    {
        protected override Module ObjectConfiguration => new PriceBandsObjectBindings();
    }
}
