/*
 * Group name strings for trader accounts; several values differ from their member names, so code
 * matching a group must use the constant's value, not its name.
 */
namespace Prilelia.Excelerator.Sage200.Services.Trader
{
    public static class TraderGroupNames
    {
        public const string Company = "Company";
        public const string Account = "Account";
        /// <summary>
        /// The value is plural, unlike the member name.
        /// </summary>
        public const string Contact = "Contacts";
        public const string Trading = "Trading";
        public const string TradingDet = "Trading Details";

        public const string AnalysisCodes = "Analysis Codes";
        public const string Payment = "Payment";

        public const string Credit = "Credit";
        public const string CreditRev = "Credit Review";
        public const string CreditTerms = "Credit Terms";

        public const string Attachments = "Attachments";
        /// <summary>
        /// The value drops the Grp prefix.
        /// </summary>
        public const string GrpMemo = "Memo";
    }
}
