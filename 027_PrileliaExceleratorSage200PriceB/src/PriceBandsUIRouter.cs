/*
 * Handles client UI events for price bands by opening a modal window for each supported event and
 * writing the user's outcome back onto the event's Result. Two flows run a three-page wizard (pick
 * bands, download options, pick stock items) whose finish handler calls the price bands API off
 * the UI thread. The third flow shows a confirmation list for a side-by-side save or populate.
 * Because the dialogs are modal, Result is set before the handler returns. The injected list and
 * stock browses are shared across calls, and the single-list flow reconfigures the list browse on
 * each call.
 */
using Autofac.Events;
using Prilelia.DTO.Base.Interfaces;
using Prilelia.DTO.Base.Models;
using Prilelia.Excelerator.Configuration;
using Prilelia.Excelerator.Sage200.PriceBands.UI.Browses;
using Prilelia.Excelerator.Sage200.PriceBands.UI.CommonWizard.Screens;
using Prilelia.Excelerator.Sage200.PriceBands.UI.SideBySideDownloadWizard.Screens;
using Prilelia.Excelerator.Sage200.PriceBands.UI.SingleListDownloadWizard.Screens;
using Prilelia.Excelerator.Sage200.PriceBands.UI.CommonWizard;
using Prilelia.Excelerator.Sage200.Types.Events;
using Prilelia.Excelerator.Types.Events;
using Prilelia.Excelerator.Types.Interfaces;
using Prilelia.Excelerator.UI;
using Prilelia.Excelerator.UI.Wizard;
using Prilelia.Sage200.Finance.Server.Types.PriceBook;
using Prilelia.Sage200.Finance.Types.Browse;
using Prilelia.Sage200.Finance.Types.PriceBands;
using Prilelia.Wpf.Enums;
using Prilelia.Wpf.ViewModels;
using System;
using System.Collections.Generic;
using System.Linq;

namespace Prilelia.Excelerator.Sage200.PriceBands.UI
{

	public class PriceBandsUIRouter : ExceleratorUI
	{
		/// <summary>
		/// Taken as concrete classes, which ObjectBindings also registers them as.
		/// </summary>
		readonly PriceBandsStockBrowse _priceBandsStockBrowse;
		readonly PriceBandsBrowseByList _priceBandsBrowseByList;
		readonly IEventPublisher _eventPublisher;
		readonly ISettingsService _settingsService;
		private readonly IPriceBandsAPI _priceBandsAPI;

		public PriceBandsUIRouter(Prilelia.DTO.Base.IProductState productState,
			PriceBandsStockBrowse priceBandsStockBrowse,
			IEventPublisher eventPublisher,
			IBrowseSettingsService settingsService,
			PriceBandsBrowseByList priceBandsBrowse,
			IPriceBandsAPI priceBandsAPI) : base(productState)
		{
			_priceBandsStockBrowse = priceBandsStockBrowse;
			_eventPublisher = eventPublisher ?? throw new ArgumentNullException(nameof(eventPublisher));
			_settingsService = settingsService ?? throw new ArgumentNullException(nameof(settingsService));
			_priceBandsBrowseByList = priceBandsBrowse ?? throw new ArgumentNullException(nameof(priceBandsBrowse));
			_priceBandsAPI = priceBandsAPI ?? throw new ArgumentNullException(nameof(priceBandsAPI));
		}


		/// <summary>
		/// Events of any other type fall through the switch and are left untouched.
		/// </summary>
		protected override void InternalHandle(IClientUIEvent @event)
		{
			switch (@event)
			{
				case SideBySideSaveSelectionEvent sideBySideSaveSelectionEvent:
					SideBySideSaveSelection(sideBySideSaveSelectionEvent);
					break;
				case SideBySideDownloadSelectionEvent sideBySideDownloadSelectionEvent:
					SideBySideDownloadSelection(sideBySideDownloadSelectionEvent);
					break;
				case SingleListDownloadSelectionEvent singleListDownloadSelectionEvent:
					SingleListDownloadSelection(singleListDownloadSelectionEvent);
					break;
			}
		}

		void SingleListDownloadSelection(SingleListDownloadSelectionEvent singleListDownloadSelectionEvent)
		{
			// The delegate captures the event, so the browse reads AllowMultiplePriceBands
			// whenever it checks whether multiple selection is allowed.
			_priceBandsBrowseByList.UseMultiSelectionDelegate = () => { return singleListDownloadSelectionEvent.AllowMultiplePriceBands; };
			// Set on the shared browse instance and not reset by this method.
			_priceBandsBrowseByList.IsDownload = true;

			//Register Wizard pages
			var pw = new WizardViewModel(Steps.All, "Select Price Bands To Download");
			pw.HelpPage = "https://help.vendor.example/articles/#!sage-200-excelerator-online-help-publication/price-bands-download-single-list";
			SelectPriceBandsVM selectPBs = new SelectPriceBandsVM(pw, _eventPublisher, _priceBandsBrowseByList);

			// Uses the injected settings service. Start options are turned on here, and this
			// page's DownloadStartPosition is copied into the result.
			SingleListDownloadOptionsVM settingsVM = new SingleListDownloadOptionsVM(pw, _settingsService);
			settingsVM.ShowStartOptions = true;
			SelectItemsVM selectStockItemsVM = new SelectItemsVM(_priceBandsStockBrowse, pw, _eventPublisher);

			// Filled by the finish handler and read after the dialog closes; it stays null if the
			// wizard is cancelled.
			List<PriceBandsDTO> selectedPriceBands = null;

			//When wizard finished - do the actual work
			pw.OnFinishAsync = async (args) =>
			{
				//Download the item by price band names...
				List<PriceBandDownloadParameters> downloadParameters = new List<PriceBandDownloadParameters>();
				// Creates one parameter set per chosen band, each with the same download type and
				// product selection. For example, bands "A" and "B" with three products give two
				// parameter sets, each carrying the three products.
				foreach (string priceBand in selectPBs.SelectedPriceBands)
					downloadParameters.Add(new PriceBandDownloadParameters(priceBand, settingsVM.GetDownloadType(), selectStockItemsVM.SelectedProducts));

				var dataArgs = new PriceBandsDataServiceArgs(downloadParameters, new List<string>());

				// Task.Run keeps the API call off the UI thread. The closure writes its result
				// into selectedPriceBands, which is used once ShowDialog returns.
				await System.Threading.Tasks.Task.Run(() => selectedPriceBands = _priceBandsAPI.GetPriceBandByParameters(dataArgs));
			};

			var wizards = new List<IWizardPage> { selectPBs, settingsVM, selectStockItemsVM };
			pw.FormMinWidth = 1000d;
			var wizard = new WizardForm(pw, wizards);
            SetCurrentOwnerHwnd(wizard, ProductState);
            wizard.ShowDialog(pw);
			// A finished wizard yields a success result with the downloaded bands and the start
			// position; otherwise the default result is stored.
			if (pw.WizardFinished)
				singleListDownloadSelectionEvent.Result = new PriceBandsDownloadSelectionResult(true, selectedPriceBands, settingsVM.DownloadStartPosition);
			else
				singleListDownloadSelectionEvent.Result = new PriceBandsDownloadSelectionResult();
		}

		private void SideBySideDownloadSelection(SideBySideDownloadSelectionEvent sideBySideSaveSelectionEvent)
		{

			//Register Wizard pages
			var pw = new WizardViewModel(Steps.All, "Select Price Bands To Download");
			pw.HelpPage = "https://help.vendor.example/articles/#!sage-200-excelerator-online-help-publication/price-bands-download-side-by-side";
            // Here the band choices come from the event's DefaultPriceBands and GetPriceBandsFunc,
            // not from the shared list browse.
            SideBySideDownloadWizard.Screens.SxSSelectPriceBandsVM selectPBs = new SideBySideDownloadWizard.Screens.SxSSelectPriceBandsVM(pw, sideBySideSaveSelectionEvent.DefaultPriceBands, sideBySideSaveSelectionEvent.GetPriceBandsFunc);

			// Gets a new BrowseSettingsService instead of the injected settings service, and hides
			// the start options.
			SideBySideDownloadWizard.Screens.SideBySideDownloadOptionsVM settingsVM = new SideBySideDownloadWizard.Screens.SideBySideDownloadOptionsVM(pw, new BrowseSettingsService());
			settingsVM.ShowStartOptions = false;
			SelectItemsVM selectStockItemsVM = new SelectItemsVM(_priceBandsStockBrowse, pw, _eventPublisher);

			List<PriceBandsDTO> selectedPriceBands = null;

			//When wizard finished - do the actual work
			pw.OnFinishAsync = async (args) =>
			{

				//Download the item by price band names...
				List<PriceBandDownloadParameters> downloadParameters = new List<PriceBandDownloadParameters>();
				// Takes the Name of every entry in PriceBandsList, with no filter on selection.
				foreach (string priceBand in selectPBs.PriceBandsList.Select(x => x.Name))
					downloadParameters.Add(new PriceBandDownloadParameters(priceBand, settingsVM.GetDownloadType(), selectStockItemsVM.SelectedProducts));

				var dataArgs = new PriceBandsDataServiceArgs(downloadParameters, new List<string>());

				await System.Threading.Tasks.Task.Run(() => selectedPriceBands = _priceBandsAPI.GetPriceBandByParameters(dataArgs));
			};

			var wizards = new List<IWizardPage> { selectPBs, settingsVM, selectStockItemsVM };
			pw.FormMinWidth = 1000d;
			var wizard = new WizardForm(pw, wizards);
            SetCurrentOwnerHwnd(wizard, ProductState);
            wizard.ShowDialog(pw);
			// DownloadStartPosition is still returned, even though the start options were hidden.
			if (pw.WizardFinished)
				sideBySideSaveSelectionEvent.Result = new PriceBandsDownloadSelectionResult(true, selectedPriceBands, settingsVM.DownloadStartPosition);
			else
				sideBySideSaveSelectionEvent.Result = new PriceBandsDownloadSelectionResult();
		}
			private void SideBySideSaveSelection(SideBySideSaveSelectionEvent sideBySideSaveSelectionEvent)
		{
			var form = new SideBySidePriceBandSelector();

			// Rows are built from PriceBandItems, so each returned name is the item's Code: a
			// selected item with Code "P1" and Name "Trade" comes back as "P1".
			var loginVM = new PriceBandSaveSideBySideVM(sideBySideSaveSelectionEvent.PriceBandItems);
			// IsPopulate only changes the caption, giving "Confirm Populate" or "Confirm Save".
			var operation = sideBySideSaveSelectionEvent.IsPopulate ? "Populate" : "Save";
			loginVM.Caption = $"Confirm {operation}";

			this.SetCurrentOwnerHwnd(form);
			form.ShowDialog(loginVM);

			// On OK the result is (true, names of the selected rows); any other dialog result
			// gives (false, null).
			if (loginVM.Result == MessageBoxWindowResult.OK)
				sideBySideSaveSelectionEvent.Result = (true, loginVM.PriceBandsList.Where(x => x.IsSelected).Select(x => x.Name).ToList());
			else
				sideBySideSaveSelectionEvent.Result = (false, null);
		}
	}
}
