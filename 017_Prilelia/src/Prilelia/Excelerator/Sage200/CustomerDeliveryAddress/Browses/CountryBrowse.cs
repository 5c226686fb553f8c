using Prilelia.Excelerator.Sage200.Browses;
using Prilelia.Excelerator.Sage200.Types.Browse;
using Prilelia.DTO.Base;
using Prilelia.DTO.Base.MetaData;
using Prilelia.DTO.Base.Models;
using Prilelia.Excelerator.UI.BrowseCore;
using Prilelia.Sage200.Finance.Server.Types;
using System;
using System.Collections.Generic;
using System.Linq;
using System.Linq.Expressions;
using System.Threading.Tasks;
using Prilelia.Sage200.Finance.Server.Types.CustomerDeliveryAddress;

namespace Prilelia.Excelerator.Sage200.CustomerDeliveryAddress.Browses
{
	/// <summary>
	/// Browse that fills the Country column of a delivery address row with the code of the picked
	/// country.
	/// </summary>
	public class CountryBrowse : BrowseServiceBase
	{
		#region Constructors

		/// <summary>
		/// The settings name keeps this browse's saved layout apart from other browses.
		/// </summary>
		public CountryBrowse(IBrowseServiceParams browseServiceParams) : base(browseServiceParams, "CustomerDeliveryAddressCountryBrowseSettings")
		{
		}

		#endregion

		#region Protected Methods

		/// <summary>
		/// This method copies the data from the selected line from the browse to the Spreadsheet.
		/// </summary>
		/// <param name="lineIndex">The index of the selected line.</param>
		/// <param name="resultSet">The selected line from the Browse.</param>
		protected override void CopyResult(int lineIndex, object resultSet)
		{
			// A result that is not a CodeAndNameDTO becomes null here, and reading its Code then
			// throws.
			var item = resultSet as CodeAndNameDTO;
			// Only the code goes into the sheet; the country name is shown in the browse but not
			// written.
			SpreadsheetIOAPI.PutValue<CustomerDeliveryAddressItemDTO>(lineIndex, x => x.Country, item.Code);
		}

		protected override Task<List<BrowseMetadata>> InternalGetAvailableFields(BrowseServiceArgs serviceArgs) =>
			Task.Run(InternalGetAvailableFieldsDTO<CodeAndNameDTO>);

		#endregion

		#region Protected Properties

		/// <summary>
		/// This method returns the Task to get the Browse data
		/// </summary>
		protected override Func<BrowseGetDataArgs, Task<List<object>>> GetSourceData =>
			_ => Task.Run(() => BrowseServicesServer.GetCountries().ToList().Select(x => (object)x).ToList());

		/// <summary>
		/// We overwrite here to specify a custom set or mandatory fields
		/// </summary>
		protected override List<string> MandatoryFields => new[] { "Code", "Name" }.ToList();

		#endregion
	}
}
