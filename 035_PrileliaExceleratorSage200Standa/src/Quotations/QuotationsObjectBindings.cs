/*
 * Registers shared client bindings, then the quotation Excelerator bindings, then the quotation
 * standard bindings; under Autofac's default, the later module wins any service both register.
 */
using Autofac;
using Prilelia.Excelerator.Sage200.SalesOrder.Quotations;
using Prilelia.Sage200.SalesOrder.Server;

namespace Prilelia.Excelerator.Sage200.Standard.Quotations
{
    public class QuotationsObjectBindings : Module
    {

        protected override void Load(ContainerBuilder builder)
        {
            builder.RegisterModule(new StandardClientObjectBindings());
            builder.RegisterModule(new SalesQuotationObjectBindings());
            builder.RegisterModule(new SalesQuotationStandardObjectBindings());
        }
    }
}
