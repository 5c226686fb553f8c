/*
 * Supplies ExceleratorFactory with the journal module, NLJournalObjectBindings, new on each
 * property read.
 */
using Autofac;
using Prilelia.Excelerator.Sage200.NLJournals;
using Prilelia.Sage200.NLJournals.Server;

namespace Prilelia.Excelerator.Sage200.Standard.NLJournals
{
    public class Factory : ExceleratorFactory
    {
        protected override Module ObjectConfiguration => new NLJournalObjectBindings();
    }
}
