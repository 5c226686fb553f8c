/*
 * Hands ExceleratorFactory the receipts module, freshly constructed each time the property is
 * read.
 */
using Autofac;
using Prilelia.Excelerator.Sage200.CBReceipts;

namespace Prilelia.Excelerator.Sage200.Standard.CBReceipts
{
    public class Factory : ExceleratorFactory
    {
        protected override Module ObjectConfiguration => new CBReceiptsObjectBindings();
    }
}
