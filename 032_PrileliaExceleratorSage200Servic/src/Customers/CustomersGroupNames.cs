namespace Prilelia.Excelerator.Sage200.Services.Customers
{
	/// <summary>
	///     Document group names, which relate to displayed group names in the spreadsheet
	/// </summary>
	internal class CustomersGroupNames
	{
		/// <summary>
		/// These values are shown as group headings in the spreadsheet, so changing a string
		/// changes the visible name.
		/// </summary>
		public const string Documents = "Documents";

		public const string Stationery = "Stationery";

        public const string Billing = "Billing";
		public const string Pricing = "Pricing";
		public const string HeadOffice = "Head Office";
	}
}
