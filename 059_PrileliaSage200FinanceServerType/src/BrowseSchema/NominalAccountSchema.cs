namespace Prilelia.Sage200.Finance.Server.Types.BrowseSchema
{
    /// <summary>
    /// This is an Auto-generated class which will be replaced every time the Proxy is Updated
    /// </summary>
    /// <remarks>
    /// Schema class for Record Retrieval using the Numbered Anchor Strategy.
    /// </remarks>
    public class NominalAccountSchema
    {
        /// <summary>
        /// Nominal Account
        /// </summary>
        private static string _NominalAccount = "AccountNumber";
        /// <summary>
        /// Cost Centre
        /// </summary>
        private static string _CostCentre = "AccountCostCentre";
        /// <summary>
        /// Department
        /// </summary>
        private static string _Department = "AccountDepartment";
        /// <summary>
        /// Nominal Name
        /// </summary>
        private static string _NominalName = "AccountName";

        /// <summary>
        /// Returns the column name used for lookup, not an account value.
        /// </summary>
        public static string NominalAccount
        {
            get { return _NominalAccount; }
        }
        public static string CostCentre
        {
            get { return _CostCentre; }
        }
        public static string Department
        {
            get { return _Department; }
        }
        /// <summary>
        /// Maps to the account name column.
        /// </summary>
        public static string NominalName
        {
            get { return _NominalName; }
        }

    }
}
