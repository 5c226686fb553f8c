using Prilelia.Excelerator.Sage200.Browses.BaseBrowses;
using Prilelia.Excelerator.Sage200.Types.Browse;
using Prilelia.Sage200.Finance.Types;

namespace Prilelia.Excelerator.Sage200.CustomerDeliveryAddress.Browses
{
	/// <summary>
	/// Represents a browse to be used for Delivery Address Format DocLayout
	/// </summary>
	public class CustomerDeliveryAddressDocumentLayoutBrowse : DocumentLayoutBaseBrowse
	{
		#region Public Constructors

		/// <summary>
		/// Initializes a new instance of the <see cref="CustomerDeliveryAddressDocumentLayoutBrowse" /> class.
		/// </summary>
		/// <param name="browseServiceParams">The browse service parameters.</param>
		public CustomerDeliveryAddressDocumentLayoutBrowse(IBrowseServiceParams browseServiceParams)
			: base(browseServiceParams, DocumentTypeEnum.CustomerDeliveryAddress,
				  "CustomerDeliveryAddressDocumentLayout")
		{
		}

		#endregion

		#region Protected Properties

		/// <summary>
		///  We override here to provide our own caption
		/// </summary>
		protected override string FormCaption
		{
			// The caption is fixed; the layouts are limited to the customer delivery address
			// document type passed to the base.
			get { return "Customer Delivery Address Layout"; }
		}

		#endregion
	}
}
