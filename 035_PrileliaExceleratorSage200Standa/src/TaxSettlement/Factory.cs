/*
 * Gives ExceleratorFactory this namespace's TaxSettlementObjectBindings, which shadows the
 * imported type with the same name.
 */
using Autofac;
using Prilelia.Excelerator.Sage200.Standard;
using Prilelia.Excelerator.Sage200.TaxSettlement;

namespace Prilelia.Excelerator.Sage200.Standard.TaxSettlement
{
    public class Factory : ExceleratorFactory
    {
        protected override Module ObjectConfiguration => new TaxSettlementObjectBindings();
    }
}
