/*
 * Builds the nominal journals container; unlike most siblings it registers the Excel
 * ObjectBindings module itself, ahead of the shared client module.
 */
using Autofac;
using Prilelia.Excelerator.Excel;
using Prilelia.Excelerator.Sage200.NLJournals;
using Prilelia.Sage200.NLJournals.Server;

namespace Prilelia.Excelerator.Sage200.Standard.NLJournals
{
    public class NLJournalObjectBindings : Module
    {

        protected override void Load(ContainerBuilder builder)
        {
            // Fully qualified to pick the Excel namespace's ObjectBindings;
            // StandardClientObjectBindings also registers a module named ObjectBindings.
            builder.RegisterModule(new Prilelia.Excelerator.Excel.ObjectBindings());
            builder.RegisterModule(new StandardClientObjectBindings());
            builder.RegisterModule(new NLJournalsObjectBindings());
            builder.RegisterModule(new StandardObjectBindings());
        }
    }
}
