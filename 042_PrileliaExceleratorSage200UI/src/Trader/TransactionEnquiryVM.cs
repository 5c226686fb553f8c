/*
 * View model for the transaction enquiry. It holds the chosen trader, the traders to pick from,
 * the chosen trader's short and full names, and two option flags that are stored with the browse
 * settings. Choosing a SelectedTrader copies its AccountReference into Trader and fills the name
 * fields; once initial data has loaded, it also refreshes the browse. AllowCustomerChange tells
 * the view whether the trader may change and is re-announced whenever the trader or the selected
 * rows change. Pressing OK saves the flags first, if they differ from the stored settings, and
 * then hands over to the base.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Threading.Tasks;
using Autofac.Events;
using Prilelia.DTO.Base;
using Prilelia.DTO.Base.Interfaces;
using Prilelia.DTO.Base.Models;
using Prilelia.Excelerator.UI.ViewModels;
using Prilelia.Excelerator.UI.Views;
using Prilelia.Sage200.Finance.Server.Types;
using Prilelia.Wpf.Core;

namespace Prilelia.Excelerator.Sage200.UI.Trader
{
    public class TransactionEnquiryVM : BasicBrowseViewModel
    {
        /// <summary>
        /// Supplies the trader list. LoadInitialData invokes it without a null check, so it must be
        /// assigned beforehand.
        /// </summary>
        public Func<List<TraderForBrowseDTO>> GetAccounts;
        private readonly ModuleTypeEnum _moduleType;
        /// <summary>
        /// False while LoadInitialData runs, so trader changes made during loading skip the extra
        /// browse refresh.
        /// </summary>
        private bool _initialDataLoaded;
        private string _trader;
        private SynchronizedObservableCollection<TraderForBrowseDTO> _traders;
        private string _shortName;
        private string _traderName;
        private TraderForBrowseDTO _selectedTrader;
        private bool _limitNLTransactions;
        private bool _reverseSignForCreditNotes;

        public TransactionEnquiryVM(ModuleTypeEnum moduleType, IBrowseService browseService, IEventPublisher eventPublisher) : base(browseService, eventPublisher)
        {
            _moduleType = moduleType;
            Caption = "Transaction Enquiry";
            // Keeps Trader and the name fields in step with the picker. AllowCustomerChange is
            // re-raised because it depends on the trader selection.
            PropertyChangedSubscription.Create(this, nameof(SelectedTrader), () =>
            {
                Trader = SelectedTrader?.AccountReference;
                ChangeTrader(SelectedTrader);
                RaisePropertyChanged(PropertyChangedEventArgsCache.Instance.Get(nameof(AllowCustomerChange)));
            });
            PropertyChangedSubscription.Create(this, nameof(SelectedData), (_, __) => { RaisePropertyChanged(PropertyChangedEventArgsCache.Instance.Get(nameof(AllowCustomerChange))); });
        }

        protected override async Task OnOkSelected()
        {
            await SaveSettings();
            await base.OnOkSelected();
        }


        public override async Task LoadInitialData()
        {
            _initialDataLoaded = false;
            Traders = new SynchronizedObservableCollection<TraderForBrowseDTO>(GetAccounts());

            // Restores a Trader preset before loading by matching AccountReference; with no match,
            // SelectedTrader becomes null. If the subscription fires here, ChangeTrader fills the
            // names but skips RefreshBrowse because _initialDataLoaded is still false, which
            // leaves the first load to the base call below.
            if (!string.IsNullOrWhiteSpace(Trader))
                SelectedTrader = Traders.FirstOrDefault(x => (x.AccountReference ?? "") == (Trader ?? ""));

            await base.LoadInitialData();
            _initialDataLoaded = true;
        }

        private async void ChangeTrader(TraderForBrowseDTO trader)
        {
            // Clearing the selection blanks both names without refreshing the browse.
            if (trader == null)
            {
                ShortName = string.Empty;
                TraderName = string.Empty;
                return;
            }

            ShortName = trader.ShortName;
            TraderName = trader.AccountName;

            if (_initialDataLoaded)
                await RefreshBrowse();
        }

        public string Trader
        {
            get { return _trader; }
            set
            {
                // The value is checked as a mandatory string, and the message given is reported
                // when it fails.
                SetAndValidateMandatoryString(value, ref _trader, "You must select a trader", nameof(Trader));
            }
        }

        public TraderForBrowseDTO SelectedTrader
        {
            get { return _selectedTrader; }
            set { SetPropertyValue(value, ref _selectedTrader); }
        }

        public string ShortName
        {
            get { return _shortName; }
            set { SetPropertyValue(value, ref _shortName); }
        }

        public string TraderName
        {
            get { return _traderName; }
            set { SetPropertyValue(value, ref _traderName); }
        }

        public SynchronizedObservableCollection<TraderForBrowseDTO> Traders
        {
            get { return _traders; }
            set
            {
                // The field is always replaced and the change always raised, even when the same
                // collection is assigned.
                _traders = value;
                RaisePropertyChanged(PropertyChangedEventArgsCache.Instance.Get(nameof(Traders)));
            }
        }

        public bool LimitNLTransactions
        {
            get => _limitNLTransactions;
            set => SetPropertyValue( value, ref _limitNLTransactions);
        }

        public bool ReverseSignForCreditNotes
        {
            get => _reverseSignForCreditNotes;
            set => SetPropertyValue(value, ref _reverseSignForCreditNotes);
        }

        protected override BrowseSettings CreateSaveSettings(IDictionary<string, int> fields)
        {
            // Assumes the base returns TransactionEnquirySettings; otherwise enquirySettings is null and the
            // next line throws.
            var enquirySettings = base.CreateSaveSettings(fields) as TransactionEnquirySettings;

            // Copies both option flags into the object the base builds, so they are saved along
            // with the field layout.
            enquirySettings.LimitNLTransactions = LimitNLTransactions;
            enquirySettings.ReverseSignForCreditNotes= ReverseSignForCreditNotes;

            return enquirySettings;
        }

        public bool AllowTransactionsFromDifferentAccounts { get; set; }

        /// <summary>
        /// True when no rows are selected or switching accounts is allowed. For example, with three
        /// rows selected and the flag false, it is false. A non-null SelectedData must be a
        /// SynchronizedObservableCollection&lt;object&gt; for the cast to succeed.
        /// </summary>
        public bool AllowCustomerChange => SelectedData == null ||
                                           ((SynchronizedObservableCollection<object>)SelectedData).Count == 0 ||
                                           AllowTransactionsFromDifferentAccounts;

        protected override void CopySettingsToVM(BrowseSettings settings)
        {
            base.CopySettingsToVM(settings);
            // The loaded settings are read as TransactionEnquirySettings, and both flags are
            // copied back into the view model.
            LimitNLTransactions = (settings as TransactionEnquirySettings).LimitNLTransactions;
            ReverseSignForCreditNotes = (settings as TransactionEnquirySettings).ReverseSignForCreditNotes;
        }

        protected async Task SaveSettings()
        {
            // Saves only when either flag differs from the stored settings, passing the stored
            // VisibleFields along with it.
            var enquirySettings = await GetSettingsWithAdorner() as TransactionEnquirySettings;

            if (enquirySettings.LimitNLTransactions != LimitNLTransactions ||
                enquirySettings.ReverseSignForCreditNotes != ReverseSignForCreditNotes)
                await SaveSettings(enquirySettings.VisibleFields);
        }

        public string TraderPrompt => $"{TraderType.ToUpperFirstLetter()} :";

        private string TraderType
        {
            get
            {
                // Every module type other than SalesOrder is treated as a supplier. The word feeds
                // the prompt and both tooltips.
                if (_moduleType != ModuleTypeEnum.SalesOrder)
                    return "supplier"; 
                return "customer";
            }
        }

        public string TraderTooltip => $"Enter a {TraderType} or pick one by clicking to the down button on the right";
        public string TraderDropdownTooltip => $"Click to pick a {TraderType} from a list";
    }
}
