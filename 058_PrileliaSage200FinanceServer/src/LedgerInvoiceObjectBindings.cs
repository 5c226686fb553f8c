/*
 * Autofac module that wires ledger invoice validation for a header type THeader. It registers
 * individual validators and five named validator groups, each built by
 * S200ObjectBindings.CreateValidatorGroup with the resolving context. It then registers a
 * TradingInstrumentGroupValidator that receives those groups. Because every group is resolved by
 * name, each constructor slot gets its intended group. The registrations are lambdas, so the
 * groups are built at resolve time, not at registration.
 */
using Autofac;
using Prilelia.API.Common;
using Prilelia.API.Common.Validation;
using Prilelia.Sage200.Finance.Server.LedgerInvoice;
using Prilelia.Sage200.Finance.Server.Types;
using Prilelia.Sage200.Finance.Server.Validation;
using Prilelia.Sage200.Finance.Server.Validation.Ledger;
using Prilelia.Sage200.Server;
using Prilelia.Sage200.Server.Core;
using Prilelia.Sage200.Server.Types;
using System;

namespace Prilelia.Sage200.Finance.Server
{
    public class LedgerInvoiceObjectBindings<THeader> : Autofac.Module where THeader : LedgerDTO
    {
        protected override void Load(ContainerBuilder builder)
        {
            builder.RegisterType<TaxAnalysisValidator>();

            // Built explicitly from the validator service aggregate and the invoice data access
            // object.
            builder.Register<DuplicateInvoiceValidator<THeader>>((c, p) =>
                new DuplicateInvoiceValidator<THeader>(c.Resolve<IValidatorServiceAggregate>(), c.Resolve<ILedgerInvoiceSDAO>()));

            builder.Register<DTOValidatorGroup>((c, _) =>
                                                S200ObjectBindings.CreateValidatorGroup(new Type[] { typeof(TradingInstrumentDetailValidator) }, c)).Named<IDTOValidatorGroup>("DetailGroup");

            // The item group names TradingInstrumentValidator and DuplicateInvoiceValidator by
            // type; the context passed to CreateValidatorGroup gives access to the registration
            // above.
            builder.Register<DTOValidatorGroup>((c, _) =>
                                                S200ObjectBindings.CreateValidatorGroup(new Type[] { typeof(TradingInstrumentValidator<THeader>), typeof(DuplicateInvoiceValidator<THeader>) }, c)).Named<IDTOValidatorGroup>("ItemGroup");

            // The final group is identified by the string "FinalValidator" rather than by a type.
            builder.Register<DTOValidatorGroup>((c, _) =>
                                                S200ObjectBindings.CreateValidatorGroup(new string[] { "FinalValidator" }, c)).Named<IDTOValidatorGroup>("FinalGroup");

            builder.Register<DTOValidatorGroup>((c, _) =>
                                                S200ObjectBindings.CreateValidatorGroup(new Type[] { typeof(ProjectAnalysisValidator) }, c)).Named<IDTOValidatorGroup>("ProjectAnalysisGroup");

            // TaxAnalysisValidator is registered by type at the top of Load.
            builder.Register<DTOValidatorGroup>((c, _) =>
                                                S200ObjectBindings.CreateValidatorGroup(new Type[] { typeof(TaxAnalysisValidator) }, c)).Named<IDTOValidatorGroup>("TaxAnalysisGroup");

            // The first two constructor arguments are null; the named groups fill the remaining
            // slots in the order item, detail, final, project analysis, tax analysis.
            builder.Register<TradingInstrumentGroupValidator<THeader>>((c, _) =>
                new TradingInstrumentGroupValidator<THeader>(null, null, c.ResolveNamed<IDTOValidatorGroup>("ItemGroup"),
                                      c.ResolveNamed<IDTOValidatorGroup>("DetailGroup"), c.ResolveNamed<IDTOValidatorGroup>("FinalGroup"), c.ResolveNamed<IDTOValidatorGroup>("ProjectAnalysisGroup"), c.ResolveNamed<IDTOValidatorGroup>("TaxAnalysisGroup")));

        }
    }
}
