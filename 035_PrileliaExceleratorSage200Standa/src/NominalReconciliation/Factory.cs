/*
 * Hands ExceleratorFactory a new NominalReconciliationFactoryObjectBindings module, which joins
 * the reconciliation bindings with the shared client and standard modules.
 */
using Autofac;
using Prilelia.Excelerator.Sage200.NominalReconciliation;
using Prilelia.Sage200.NominalReconciliation.Server;

namespace Prilelia.Excelerator.Sage200.Standard.NominalReconciliation
{
    public class Factory : ExceleratorFactory
    {
        protected override Module ObjectConfiguration => new NominalReconciliationFactoryObjectBindings();
    }
}
