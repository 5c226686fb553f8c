/*
 * Supplies ExceleratorFactory with the payments module, building a new instance each time the
 * property is read.
 */
using Autofac;
using Prilelia.Excelerator.Sage200.CBReceipts;
namespace Prilelia.Excelerator.Sage200.Standard.CBPayments
{
    public class Factory : ExceleratorFactory
    {
        protected override Module ObjectConfiguration => new CBPaymentsObjectBindings();
    }
}
