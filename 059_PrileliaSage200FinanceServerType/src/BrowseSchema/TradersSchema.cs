namespace Prilelia.Sage200.Finance.Server.Types.BrowseSchema
{
    /// <summary>
    /// This is an Auto-generated class which will be replaced every time the Proxy is Updated
    /// </summary>
    /// <remarks>
    /// Schema class for Record Retrieval using the Numbered Anchor Strategy.
    /// </remarks>
    public class TradersSchema
    {
        /// <summary>
        /// Address line 1
        /// </summary>
        private static string _Address1 = "AddressLine1";
        /// <summary>
        /// Address line 2
        /// </summary>
        private static string _Address2 = "AddressLine2";
        /// <summary>
        /// Address line 3
        /// </summary>
        private static string _Address3 = "AddressLine3";
        /// <summary>
        /// Address line 4
        /// </summary>
        private static string _Address4 = "AddressLine4";
        /// <summary>
        /// Post/Zip code
        /// </summary>
        private static string _PostCode = "PostCode";
        /// <summary>
        /// County/State
        /// </summary>
        private static string _County = "County";
        /// <summary>
        /// City
        /// </summary>
        private static string _City = "City";
        /// <summary>
        /// Default Nominal Code
        /// </summary>
        private static string _DefaultNominalCode = "DefaultNominalAccountNumber";
        /// <summary>
        /// The default cost centre and department pair with the default nominal code to give the
        /// trader's full default nominal account.
        /// </summary>
        private static string _DefaultCostCentre = "DefaultNominalCostCentre";
        private static string _DefaultDepartment = "DefaultNominalDepartment";
        /// <summary>
        /// CurrencySymbol
        /// </summary>
        private static string _CurrencySymbol = "CurrencySymbol";
        /// <summary>
        /// CountryCode
        /// </summary>
        private static string _CountryCode = "CountryCode";
        /// <summary>
        /// Credit Limit
        /// </summary>
        private static string _CreditLimit = "CreditLimit";

        /// <summary>
        /// Address lines one to four map in order to the AddressLine columns.
        /// </summary>
        public static string Address1
        {
            get { return _Address1; }
        }
        public static string Address2
        {
            get { return _Address2; }
        }
        public static string Address3
        {
            get { return _Address3; }
        }
        public static string Address4
        {
            get { return _Address4; }
        }
        public static string PostCode
        {
            get { return _PostCode; }
        }
        public static string County
        {
            get { return _County; }
        }
        public static string City
        {
            get { return _City; }
        }
        /// <summary>
        /// Column holding the trader's default nominal account number.
        /// </summary>
        public static string DefaultNominalCode
        {
            get { return _DefaultNominalCode; }
        }
        public static string DefaultCostCentre
        {
            get { return _DefaultCostCentre; }
        }
        public static string DefaultDepartment
        {
            get { return _DefaultDepartment; }
        }
        public static string CurrencySymbol
        {
            get { return _CurrencySymbol; }
        }
        public static string CountryCode
        {
            get { return _CountryCode; }
        }
        /// <summary>
        /// Column name for the trader's credit limit; the limit itself is not held here.
        /// </summary>
        public static string CreditLimit
        {
            get { return _CreditLimit; }
        }

    }
}
