using Prilelia.Excelerator.Types.Browse;
using Prilelia.Sage200.Finance.Types.NominalLedger;

namespace Prilelia.Excelerator.Sage200.UI.NL
{
    /// <summary>
    /// What the NL journals module's journal browses take from the module's scope (an aggregate
    /// service): the journal API they list and fetch the journals through.
    /// </summary>
    public interface INLJournalServiceAggregate
    {
        INLJournalAPI NLJournalAPI { get; }
    }

    /// <summary>
    /// The browse settings and sheet access of the journal browses (an aggregate service); their
    /// saved settings carry the reverse sign choice.
    /// </summary>
    public interface INLJournalSettingsAPI : IBrowseExceleratorBaseParams
    {
    }
}
