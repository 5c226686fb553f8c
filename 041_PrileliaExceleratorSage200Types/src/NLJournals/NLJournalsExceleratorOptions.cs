/*
 * Option key strings for nominal journal settings.
 */
namespace Prilelia.Excelerator.Sage200.Types.NLJournals
{
    public static class NLJournalsExceleratorOptions
    {
        /// <summary>
        /// The stored key text ends in "Errors", unlike the member name.
        /// </summary>
        public const string IgnoreRecurringDates = "IgnoreRecurringDatesErrors";
        public const string OverwriteJournalExist = "OverwriteJournalExist";
    }
}
