/*
 * Shows a browse of traders that allows several rows to be selected, with its data coming from a
 * supplied fetch function, and hands the chosen rows back through a delegate the caller sets. Each
 * fetch builds its arguments from ActiveTrader. Copying results passes four things to
 * ExceleratorMethodInvoker: the download flag, the selected rows, the visible field order and the
 * current index.
 */
namespace Prilelia.Excelerator.Sage200.LedgerAllocation.Browses
{
	public class AllocationTradersBrowse
			: Prilelia.Excelerator.Shared.BrowseMetadataFeedBased<
					Prilelia.Sage200.Finance.Types.Browse.ActiveBrowseGetDataArgs>
	{
		public AllocationTradersBrowse(
				System.Func<Prilelia.Sage200.Finance.Types.Browse.ActiveBrowseGetDataArgs,
						System.Collections.Generic.List<object>> getDataFunc,
				System.Func<System.Collections.Generic.IEnumerable<Prilelia.DTO.Base.MetaData.BrowseMetadata>>
						metadataFunc,
				Prilelia.DTO.Base.Interfaces.ISettingsService settingsService,
				string settingsFileName)
		: base(getDataFunc, metadataFunc, settingsService, settingsFileName)
	{
	} 
		public delegate bool InvokeExceleratorMethod(bool fromDownload, System.Collections.Generic.List<object> traders, System.Collections.Generic.List<string> fieldOrder, int currentIndex);

		public InvokeExceleratorMethod ExceleratorMethodInvoker { get; set; }

		protected override bool GetAllowMultiSelection()
		{
			return true;
		}

		public bool ActiveTrader { get; set; }

		/// <summary>
		/// ExceleratorMethodInvoker must be assigned before results are copied, because invoking a
		/// null delegate throws NullReferenceException. The selection is copied into a new list
		/// first.
		/// </summary>
		protected override void InternalCopyResults(System.Collections.IList selectedData)
		{
			this.ExceleratorMethodInvoker(
					this.IsDownload,
					new System.Collections.Generic.List<object>(System.Linq.Enumerable.Cast<object>(selectedData)),
					this.CurrentVisibleFields,
					this.Index);
		}

		/// <summary>
		/// Each row is an IList whose first element is the key, and a first element that isn't a
		/// string gives null.
		/// </summary>
		protected override string PrimaryColumnValue(object dto)
		{
			// returns the first value of the parameter
			return ((System.Collections.IList)dto)[0] as string;
		}

		/// <summary>
		/// The lambda reads ActiveTrader each time arguments are built, not when this method runs,
		/// so setting ActiveTrader later still changes the next fetch.
		/// </summary>
		protected override void InitialiseViewModel()
		{
			base.InitialiseViewModel();

			// Sets the Browse arguments used to fetch the browse data. This is because we need to determine if the browse
			// should return Active Traders
			this.ViewModel.CreateBrowseDataArgs =
					getTheseFields => new Prilelia.Sage200.Finance.Types.Browse.ActiveBrowseGetDataArgs(
							this.ActiveTrader,
							getTheseFields);
		}
	}
}
