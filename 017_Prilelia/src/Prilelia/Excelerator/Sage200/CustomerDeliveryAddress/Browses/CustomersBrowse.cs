using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;
using Prilelia.DTO.Base.MetaData;
using Prilelia.DTO.Base.Models;
using Prilelia.Excelerator.UI.BrowseCore;
using Prilelia.Excelerator.UI.ViewModels;
using Prilelia.Excelerator.Types.Browse;
using Prilelia.Excelerator.Types.MetaData;
using Prilelia.Sage200.Finance.Server.Types.BrowseSchema;
using Prilelia.Sage200.Types.Browse;
using Prilelia.Sage200.Finance.Types.Browse;

namespace Prilelia.Excelerator.Sage200.CustomerDeliveryAddress.Browses
{
	/// <summary>
	/// Simple browse for Sage200 Customers
	/// </summary>
	public class CustomersBrowse : BrowseMetadataFeedBased
	{
		#region Public Fields

		/// <summary>
		/// Callback taking the selected rows, the target field and a row index, for pulling several
		/// customers into the sheet at once.
		/// </summary>
		public Action<IList, ExcelMetaDataField, int> DownloadCustomersFromBrowse;

		#endregion

		#region Public Constructors

		/// <summary>
		/// Initializes a new instance of the <see cref="CustomersBrowse" /> class.
		/// </summary>
		public CustomersBrowse(
			Func<BrowseGetDataArgs, List<object>> getDataFunc,
			Func<List<BrowseMetadata>> metadataFunc,
			IBrowseExceleratorBaseParams browseExceleratorBaseParams,
			string settingsFileName)
			: base(getDataFunc, metadataFunc, browseExceleratorBaseParams, settingsFileName)
		{
			this.Caption = "Customers...";
		}

		/// <summary>
		/// Initializes a new instance of the <see cref="CustomersBrowse" /> class.
		/// </summary>
		public CustomersBrowse(Func<BrowseGetDataArgs, List<object>> getDataFunc,
			Func<List<BrowseMetadata>> metadataFunc, Func<BrowseGetDataArgs, List<object>> getFastSelDataFunc,
			Func<BrowseGetDataArgs, List<object>> getAllSelDataFunc,
			Action<BasicBrowseViewModel, int> ifAllMethodToInvoke,
			IBrowseExceleratorBaseParams browseExceleratorBaseParams,
			string settingsFileName,
			Excelerator excelerator)
			: base(
				getDataFunc,
				metadataFunc,
				getFastSelDataFunc,
				getAllSelDataFunc,
				ifAllMethodToInvoke,
				browseExceleratorBaseParams,
				settingsFileName)
		{
			this.Caption = "Customers...";
			// Records in group 1 are selected together, so picking one selects its group.
			this.TieRecordSelectionToGroup(1);
		}

		/// <summary>
		/// Gets a value indicating whether this instance allow multi selection.
		/// </summary>
		/// <value>
		/// <c>true</c> if this instance allow multi selection; otherwise, <c>false</c>.
		/// </value>
		protected override bool GetAllowMultiSelection()
		{
			// Multi selection is always on, so one pick can fill several rows.
			return true;
		}

		#endregion

		#region Public Properties

		/// <summary>
		/// When true, the data request asks for active customers only; it is read each time a
		/// request is built.
		/// </summary>
		public bool ActiveCustomers { get; set; }


		#endregion

		#region Protected Methods

		/// <summary>
		/// This method copies the data from the selected line from the browse to the Spreadsheet.
		/// </summary>
		/// <param name="rowIndex">Index of the row.</param>
		/// <param name="resultSet">The result set.</param>
		protected override void CopyResult(int rowIndex, object resultSet)
		{
			// The selection arrives as a list of column values; any other type gives null and
			// nothing is written.
			var item = resultSet as List<object>;

			// Keeps the path of the current field up to and including its last dot, so sibling
			// fields of the same parent are addressed. For "Customer.AccountReference" the prefix
			// is "Customer."; a name with no dot gives an empty prefix.
			var prefix = CurrentRange.PropertyName.FullName()
				.Substring(0, CurrentRange.PropertyName.FullName().LastIndexOf(".") + 1);

			if (item != null)
			{
				// The first column is taken as the account reference, so it must stay first in the
				// result columns.
				SpreadsheetIOAPI.PutValue(rowIndex,
					prefix + "AccountReference",
					item[0].ToString());
				// The name is written only when the Name column is visible, and its value is found
				// by that column's position in the visible fields.
				if (CurrentVisibleFields.Contains(CustomerSchema.Name))
					SpreadsheetIOAPI.PutValue(rowIndex, prefix + "Name",
						Convert.ToString(item.ElementAt(CurrentVisibleFields.IndexOf(CustomerSchema.Name))));
			}
		}

		/// <summary>
		/// The base setup runs first so that the ViewModel exists before the data args factory is
		/// replaced.
		/// </summary>
		protected override void InitialiseViewModel()
		{
			base.InitialiseViewModel();
			// Every fetch carries the ActiveCustomers flag along with the fields asked for.
			ViewModel.CreateBrowseDataArgs =
				(getTheseFields) => new ActiveBrowseGetDataArgs(ActiveCustomers, getTheseFields);
		}

		#endregion
	}
}
