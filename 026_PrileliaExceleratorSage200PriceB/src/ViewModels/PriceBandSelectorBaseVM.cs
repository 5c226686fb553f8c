/*
 * Base for the price band picker dialogs, holding the band list and an OK command that closes the
 * window with an OK result. The constructor turns two flags into fixed visibilities for a
 * drop-down and a text block. OK is enabled only while some band is ticked, and assigning the list
 * wires item changes to re-check that.
 */
using Prilelia.Excelerator.Sage200.PriceBands.Models;
using Prilelia.Excelerator.UI.ViewModels;
using Prilelia.Wpf;
using Prilelia.Wpf.Async;
using Prilelia.Wpf.ViewModels;
using System.Linq;
using System.Windows;

namespace Prilelia.Excelerator.Sage200.PriceBands.ViewModels
{
    public abstract class PriceBandSelectorBaseVM<PriceBandListType> : ValidationWithAsyncViewModel where PriceBandListType : PriceBandBaseVM
    {
        #region Fields

        protected ObservableItemsCollection<PriceBandListType> _priceBandsList;

        #endregion Fields

        #region Constructors

        public PriceBandSelectorBaseVM(bool showDropDown, bool showTextBlock) : base()
        {
            ShowDropDown = showDropDown ? Visibility.Visible : Visibility.Collapsed;
            ShowTextBlock = showTextBlock ? Visibility.Visible : Visibility.Collapsed;
            OKCommand = new RelayCommand(o =>
            {
                ///Setting the result forces the MessageBoxViewModel
                //// window to close
                Result = Wpf.Enums.MessageBoxWindowResult.OK;

                CloseWindow();
            }, OKAllowed);



        }

        #endregion Constructors

        #region Properties
        protected virtual bool OKAllowed(object obj)
        {
            // A null list, as before data is loaded, or a list with nothing ticked keeps OK
            // disabled.
            if (PriceBandsList == null) return false;
            return PriceBandsList.Any(p => p.IsSelected);
        }

        public ObservableItemsCollection<PriceBandListType> PriceBandsList
        {
            get => _priceBandsList;
            set
            {
                _priceBandsList = value;
                OnPropertyChanged(nameof(PriceBandsList));
                if (_priceBandsList != null)
                {
                    // Any property change on any item re-queries OK, so ticking or unticking a
                    // band updates the button at once.
                    _priceBandsList.ItemPropertyChangedEvent += (sender, e) =>
                    {
                        OKCommand.RaiseCanExecuteChanged();
                    };
                }
            }
        }

        public Visibility ShowDropDown { get; }

        public Visibility ShowTextBlock { get; }

        public bool ShowDownloadOptions { get; set; }

        #endregion Properties
    }
}
