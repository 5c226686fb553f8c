/*
 * Public group name strings for customer records, compiled into callers as constants.
 */
namespace Prilelia.Excelerator.Sage200.Services.Customers
{
    public static class GroupNames
    {
        public const string Documents = "Documents";
        public const string Stationery = "Stationery";
        public const string Billing = "Billing";
        public const string Pricing = "Pricing";
        /// <summary>
        /// The value holds a space, unlike the member name.
        /// </summary>
        public const string HeadOffice = "Head Office";
    }
}
