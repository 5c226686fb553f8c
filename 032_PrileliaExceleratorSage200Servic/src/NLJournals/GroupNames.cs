/*
 * Holds the display-group name strings used to group journal header, journal detail and
 * recurring-date fields.
 */
namespace Prilelia.Excelerator.Sage200.Services.NLJournals
{
    public static class GroupNames
    {
        public static string JournalHeader = "Journal";
        public static string JournalDetails = "JournalDetails";
        public static string RecurringDatesGroup = "RecurringDate";
    }
}
