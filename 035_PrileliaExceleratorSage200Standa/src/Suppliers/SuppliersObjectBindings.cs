/*
 * Combines the supplier Excelerator bindings, the shared client bindings and the standard
 * bindings.
 */
using Autofac;
using Prilelia.Excelerator.Sage200.Suppliers;
using Prilelia.Sage200.Supplier.Server;

namespace Prilelia.Excelerator.Sage200.Standard.Suppliers
{
    public class SuppliersObjectBindings : Module
    {

        protected override void Load(ContainerBuilder builder)
        {
            builder.RegisterModule(new Prilelia.Excelerator.Sage200.Suppliers.SuppliersObjectBindings());
            builder.RegisterModule(new StandardClientObjectBindings());
            // The generic form builds the module through its parameterless constructor, matching
            // the new-instance calls used elsewhere.
            builder.RegisterModule<StandardObjectBindings>();
        }

    }
}
