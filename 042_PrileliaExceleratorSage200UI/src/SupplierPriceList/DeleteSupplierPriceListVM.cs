/*
 * Runs a dialog that deletes a supplier's ticked price list entries. LoadInitialData fetches
 * suppliers and may preselect one, and changing SelectedSupplier reloads that supplier's rows and
 * resets the count. Ticking rows recounts the selection, which sets IsValid and so enables Delete.
 * Delete asks for confirmation through the event publisher, sends the ticked stock codes to the
 * API, and closes the window only when DeleteSelected returns true.
 */
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Linq;
using System.Threading.Tasks;
using Autofac.Events;
using Prilelia.DTO.Base.Models;
using Prilelia.Excelerator.Types.Events;
using Prilelia.Excelerator.UI.ViewModels;
using Prilelia.Sage200.Finance.Server.Types;
using Prilelia.Sage200.Finance.Server.Types.PriceList;
using Prilelia.Sage200.Finance.Types.PriceList;
using Prilelia.Wpf;
using Prilelia.Wpf.Async;
using Prilelia.Wpf.Core;
using Prilelia.Wpf.Enums;
using Prilelia.Wpf.ViewModels;

namespace Prilelia.Excelerator.Sage200.UI.SupplierPriceList
{
    public class DeleteSupplierPriceListVM : ValidationWithAsyncViewModel
    {
        private readonly ISupplierPriceListAPI _supplierPriceListAPI;
        private readonly string _defaultSupplier;
        private readonly IEventPublisher _eventPublisher;

        private string _supplierName;
        private string _shortName;
        private string _numberOfPriceListItemsSelected;

        private SupplierBrowseDTO _selectedSupplier;

        private ObservableItemsCollection<StockItemSupplierPriceVM> _stockItemSupplierPriceList;
        private ObservableCollection<SupplierBrowseDTO> _suppliers;
        private bool _isSuppliersDropDown;

        public DeleteSupplierPriceListVM(ISupplierPriceListAPI supplierPriceListAPI, string defaultSupplier, IEventPublisher eventPublisher)
        {
            _supplierPriceListAPI = supplierPriceListAPI ?? throw new ArgumentNullException(nameof(supplierPriceListAPI));
            _defaultSupplier = defaultSupplier;
            _eventPublisher = eventPublisher ?? throw new ArgumentNullException(nameof(eventPublisher));
            OKButtonCaption = "Delete";

            // Delete can run only while IsValid, which SetTotalSelected makes true only while a
            // row is ticked; declining, an API failure or an exception returns false and keeps the
            // window open.
            OKCommand = new RelayCommand(_ =>
            {
                if (DeleteSelected())
                {
                    Result = MessageBoxWindowResult.OK;
                    CloseWindow();
                }
            },
            _ => IsValid);

            // Setting SelectedSupplier from code, as LoadInitialData does, reloads rows just as a
            // user pick does.
            PropertyChangedSubscription.Create(this, nameof(SelectedSupplier), (sender, args) => SupplierSelectionChanged());
        }

        public async Task LoadInitialData()
        {
            List<SupplierBrowseDTO> supplierBrowseDtos = null;
            // The API call runs on a thread pool task and fills the captured local;
            // ConfigureAwait(true) resumes on the UI context, so Suppliers is set there.
            await RunMonitoredAsyncBeforeWindow(c =>
            {
                AsyncAdornerStatusViewModel.CommandLoadingText = "Getting prices";
                return Task.Run(() => supplierBrowseDtos = _supplierPriceListAPI.GetSuppliers());
            }, new BrowseServiceArgs()).ConfigureAwait(true);

            Suppliers = new ObservableCollection<SupplierBrowseDTO>(supplierBrowseDtos);

            if (!string.IsNullOrWhiteSpace(_defaultSupplier))
            {
                // Null account references on either side compare as empty strings, and the first
                // match wins; with no match SelectedSupplier becomes null.
                SelectedSupplier = Suppliers.FirstOrDefault(x => (x.AccountReference ?? "") == (_defaultSupplier ?? ""));
            }
        }

        public ObservableCollection<SupplierBrowseDTO> Suppliers
        {
            get => _suppliers;
            private set => SetPropertyValue(value, ref _suppliers);
        }

        public string SupplierName
        {
            get => _supplierName;
            set => SetPropertyValue(value, ref _supplierName);
        }

        public string ShortName
        {
            get => _shortName;
            set => SetPropertyValue(value, ref _shortName);
        }

        public string NumberOfPriceListItemsSelected
        {
            get => _numberOfPriceListItemsSelected;
            set => SetPropertyValue(value, ref _numberOfPriceListItemsSelected);
        }

        public bool IsSuppliersDropDown
        {
            get => _isSuppliersDropDown;
            set => SetPropertyValue(value, ref _isSuppliersDropDown);
        }

        public SupplierBrowseDTO SelectedSupplier
        {
            get => _selectedSupplier;
            set => SetPropertyValue(value, ref _selectedSupplier);
        }

        /// <summary>
        /// Resetting the count to zero also disables Delete until a row is ticked in the freshly
        /// loaded list.
        /// </summary>
        private void SupplierSelectionChanged()
        {
            ShortName = SelectedSupplier.ShortName;
            SupplierName = SelectedSupplier.AccountName;
            IsSuppliersDropDown = false;
            InitialiseData();
            SetTotalSelected(0);
        }

        /// <summary>
        /// Returns true after a successful delete and also when nothing was ticked, after telling
        /// the user; the status list is cleared first so earlier messages don't linger.
        /// </summary>
        private bool DeleteSelected()
        {
            ClearStatusList();
            var confirmDeletionEvent =
                new DisplayConfirmationEvent("", "Are you sure to delete selected Price List Items(s)?");
            _eventPublisher.Publish(confirmDeletionEvent);
            // Result is read straight after Publish, so it holds whatever the handler set while
            // handling the event.
            if (!confirmDeletionEvent.Result)
                return false;

            var selectedStockCodes = StockItemSupplierPriceList.Where(stockitemsupplier => stockitemsupplier.IsSelected).ToList();

            if (selectedStockCodes.Count > 0)
            {
                try
                {
                    // Each ticked row contributes only its StockItemCode; ticking rows A and C for
                    // supplier S sends codes A and C with account reference S.
                    var supplierStockItemsList = new SupplierStockItemsFetchDTO
                    {
                        StockOrSupplierStockCodes = selectedStockCodes.Select(c =>
                            new StockItemFetchDTO
                            {
                                StockCode = c.StockItemCode
                            }).ToList(),

                        AccountReference = SelectedSupplier.AccountReference
                
                    };
                    // On success the rows are fetched again so deleted entries drop out; on
                    // failure errors come from this request object's ErrorList, filed under the
                    // Deletion key.
                    if (_supplierPriceListAPI.Delete(supplierStockItemsList))
                    {
                        InitialiseData();
                        _eventPublisher.Publish(new InformationEvent("Deletion successful", HelpPage));
                        SetTotalSelected(0);
                    }
                    else
                    {
                        AdjustStatusList("Deletion", CreateValidationResultsFromErrorList(supplierStockItemsList.ErrorList));
                        return false;
                    }
                }
                catch (Exception ex)
                {
                    _eventPublisher.Publish(new AppExceptionEvent(ex));
                    return false;
                }
            }
            else
            {
                _eventPublisher.Publish(new InformationEvent("Please select Price List Item(s) to delete.", HelpPage));
            }
            return true;
        }

        public ObservableItemsCollection<StockItemSupplierPriceVM> StockItemSupplierPriceList
        {
            get => _stockItemSupplierPriceList;
            private set => SetPropertyValue(value, ref _stockItemSupplierPriceList, nameof(StockItemSupplierPriceList));
        }

        private void InitialiseData()
        {
            var fetchData = new SupplierStockItemsFetchDTO
            {
                AccountReference = SelectedSupplier.AccountReference
            };
            var stockItemSuppliers = _supplierPriceListAPI.GetSupplierStockItems(fetchData).StockItemSupplierList;
            var stockItemSupplierPriceVms = stockItemSuppliers.Select(dto => new StockItemSupplierPriceVM(dto)).ToList();
            StockItemSupplierPriceList = new ObservableItemsCollection<StockItemSupplierPriceVM>(stockItemSupplierPriceVms);
            // Each reload replaces the collection, so the recount handler is attached to the new
            // one; it recounts all rows on any item property change.
            StockItemSupplierPriceList.ItemPropertyChangedEvent += (sender, args) =>
                SetTotalSelected(StockItemSupplierPriceList.Count(x => x.IsSelected));
        }

        private void SetTotalSelected(int totalSelected)
        {
            // Three ticked rows show "No. of items selected : 3" and set IsValid;
            // RaiseCanExecuteChanged makes Delete re-query it, and old Deletion errors are
            // dropped.
            NumberOfPriceListItemsSelected = "No. of items selected : " + totalSelected;
            IsValid = totalSelected > 0;
            OKCommand.RaiseCanExecuteChanged();
            ClearFromStatusList("Deletion");
        }
    }

}
