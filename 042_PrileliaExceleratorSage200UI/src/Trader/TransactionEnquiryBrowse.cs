/*
 * Builds a multi-select browse of ledger transactions for one trader account, paired with a
 * TransactionEnquiryVM view model and a TransactionEnquiryForm window. The caller supplies two
 * delegates, one that loads transactions and one that loads the list of accounts.
 * InitialiseViewModel gives the accounts delegate to the view model and makes every data request
 * carry the view model's current Trader. GetSourceData then runs the transactions delegate on a
 * worker task. DefaultTrader and AllowTransactionsFromDifferentAccounts are copied onto the view
 * model only after it is initialised, so they must be set before that point.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Threading.Tasks;
using Prilelia.DTO.Base;
using Prilelia.DTO.Base.MetaData;
using Prilelia.DTO.Base.Models;
using Prilelia.Excelerator.Types.Browse;
using Prilelia.Excelerator.UI.BrowseCore;
using Prilelia.Excelerator.UI.Views;
using Prilelia.Sage200.Finance.Server.Types;
using Prilelia.Sage200.Finance.Types.Browse;
using Prilelia.Excelerator.UI.ViewModels;
using Prilelia.Wpf.Core;
using Prilelia.Sage200.Server.Types;

namespace Prilelia.Excelerator.Sage200.UI.Trader
{
    public class TransactionEnquiryBrowse : BrowseBaseNew<TransactionEnquirySettings>
    {
        private readonly Func<BrowseGetDataArgs, List<LedgerDTO>> _getTransactions;
        private readonly Func<List<TraderForBrowseDTO>> _getAccounts;
        private readonly ModuleTypeEnum _moduleType;

        public TransactionEnquiryBrowse(INewBrowseParams newBrowseParams,
                                        Func<BrowseGetDataArgs, List<LedgerDTO>> getTransactions,
                                        Func<List<TraderForBrowseDTO>> getAccounts,
                                        string settingsFileName,
                                        ModuleTypeEnum moduleType)
            : base(newBrowseParams)
        {
            // Both delegates are required: a null one stops construction at once instead of
            // failing on the first data request.
            _getTransactions = getTransactions ?? throw new ArgumentNullException(nameof(getTransactions));
            _getAccounts = getAccounts ?? throw new ArgumentNullException(nameof(getAccounts));
            _moduleType = moduleType;
            SettingsFileName = settingsFileName;

            // Runs after the view model is initialised and pushes the two public properties of
            // this browse onto it. It always returns true.
            AfterViewModelInitialise = _ =>
            {
                TransactionEnquiryVM().Trader = DefaultTrader;
                TransactionEnquiryVM().AllowTransactionsFromDifferentAccounts = AllowTransactionsFromDifferentAccounts;
                return true;
            };
        }

        public bool AllowTransactionsFromDifferentAccounts { get; set; }
        protected override string SettingsFileName { get; }
        public string DefaultTrader { get; set; }

        protected override bool DefaultMultiSelection => true;   // Multiple selection in all

        protected override void InitialiseViewModel()
        {
            base.InitialiseViewModel();

            TransactionEnquiryVM().GetAccounts = _getAccounts;
            // The lambda reads Trader each time it runs, so picking another trader changes the
            // account used by the next request. Credits and debits are both requested, and
            // OpenOnly is switched off.
            ViewModel.CreateBrowseDataArgs = justFields => new AccountItemsGetDataArgs(TransactionEnquiryVM().Trader,
                    CreditsOrDebitsEnum.Both, justFields) {OpenOnly = false};
        }

        protected override Func<BrowseGetDataArgs, Task<List<object>>> GetSourceData =>
            args => {
                    var getData=Task.Run(() => 
                    {
                        // With a blank account the browse gets an empty list and the transactions
                        // delegate is never called. Otherwise the LedgerDTO rows are cast to
                        // object to match the base's row type.
                        return string.IsNullOrWhiteSpace((args as AccountItemsGetDataArgs).Account) ? 
                            new List<object>() : _getTransactions(args).Cast<object>().ToList(); 
                    });
                    return getData;
            };

        protected override IDictionary<string, int> SetDefaultFields(IEnumerable<BrowseMetadata> allFields)
        {
            // Keys are LedgerDTO field names and values are their default column positions.
            // SetDefaultFieldsToList combines this map with allFields.
            var dictFields = new Dictionary<string, int>
            {
                {"AccountReference", 1},
                {"Reference", 2},
                {"SecondReference", 4},
                {"DocumentType", 5},
                {"InvoiceDate", 6},
                {"GrossValue", 7},
                {"URN", 8},
                {"IsFullyAllocated", 9},
            };
            return SetDefaultFieldsToList(allFields, dictFields);
        }

        protected override bool RemoveOnSelected => true;

        protected override List<string> MandatoryFields => new[] {"Reference", "URN" }.ToList();

        private TransactionEnquiryVM TransactionEnquiryVM() => (TransactionEnquiryVM) ViewModel;

        protected override Task<List<BrowseMetadata>> InternalGetAvailableFields(BrowseServiceArgs serviceArgs)
        {
            return Task.Run(() =>
            {
                // Field metadata is built from LedgerDTO. Only two display names are overridden:
                // URN keeps its name, and DocumentType is shown as Type.
                var fields = InternalGetAvailableFieldsDTO<LedgerDTO>();
                fields.First(x => x.Name == "URN").FriendlyName = "URN";
                fields.First(x => x.Name == "DocumentType").FriendlyName = "Type";
                return fields;
            });
        }

        protected override BasicBrowseViewModel ViewModelFactory()
        {
            // The module type decides whether the view model's prompts say customer or supplier.
            return new TransactionEnquiryVM(_moduleType, this, EventPublisher);
        }

        protected override AdvBrowseForm BrowseFormFactory()
        {
            return new TransactionEnquiryForm();
        }
    }

    /// <summary>
    /// Generic holder for a list of items.
    /// </summary>
    public class Traders<T>
    {
        public List<T> Items { get; set; }
    }
}
