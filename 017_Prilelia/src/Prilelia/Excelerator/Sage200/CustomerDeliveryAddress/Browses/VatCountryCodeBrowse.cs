using Prilelia.Excelerator.Sage200.Browses;
using Prilelia.Excelerator.Sage200.Types.Browse;

namespace Prilelia.Excelerator.Sage200.CustomerDeliveryAddress.Browses
{
	/// <summary>
	/// Represents a browse to select VAT Country
	/// </summary>
	public class VATCountryCodeBrowse : ServiceCodeAndNameBrowse
	{
		public VATCountryCodeBrowse(IBrowseServiceParams browseServiceParams)
			: base(browseServiceParams.BrowseServicesServer.GetCountries, browseServiceParams, "CustomerDeliveryAddressVATCountryCodeBrowseSettings")
		{
		}

		#region Protected Properties

		/// <summary>
		/// Gets the caption to use on the browse form
		/// </summary>
		protected override string FormCaption
		{
			// The caption is fixed; the codes and names come from the base code-and-name browse.
			get { return "VAT Country Codes"; }
		}

		/// <summary>
		/// Gets the caption for the description column
		/// </summary>
		protected override string DescriptionCaption
		{
			// The description column holds the country, so its header says so.
			get { return "Country"; }
		}

		#endregion
	}
}
