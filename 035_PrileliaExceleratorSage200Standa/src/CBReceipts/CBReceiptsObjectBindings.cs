/*
 * Wires the cash book receipts container from the shared client module, the receipts standard
 * module and the receipts Excelerator module, in that order.
 */
using Autofac;
using Prilelia.Excelerator.Sage200.CBReceipts;
using Prilelia.Sage200.CBReceipts.Server;
namespace Prilelia.Excelerator.Sage200.Standard.CBReceipts
{
    public class CBReceiptsObjectBindings: Module
    {

        protected override void Load(ContainerBuilder builder)
        {
            builder.RegisterModule(new StandardClientObjectBindings());
            builder.RegisterModule(new CBReceiptsStandardObjectBindings());
            // Qualified because this class shares the simple name CBReceiptsObjectBindings, which
            // would otherwise resolve to itself.
            builder.RegisterModule(new Prilelia.Excelerator.Sage200.CBReceipts.CBReceiptsObjectBindings());
        }
    }
}
