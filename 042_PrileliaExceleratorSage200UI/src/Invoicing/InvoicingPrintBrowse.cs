/*
 * Lets the user choose the documents to print from a browse grid, along with the print layouts
 * used for invoices and for credit notes. The constructor stores the invoicing API and defers
 * view-model setup to AfterViewModelInitialise, which wires the data arguments, the layout
 * defaults and the captions once the view model exists. GetSourceData fills the two layout lists
 * on the first fetch and returns the document rows. SourceDataChangedEvent then picks default
 * layouts. The view model and the form come from the two factory overrides, and the view model is
 * used as InvoicingPrintVM throughout.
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
using Prilelia.Excelerator.UI.ViewModels;
using Prilelia.Excelerator.UI.Views;
using Prilelia.Sage200.Finance.Server.Types;
using Prilelia.Sage200.Finance.Server.Types.SalesOrder.Header;
using Prilelia.Sage200.Finance.Types;
using Prilelia.Sage200.Finance.Types.Browse;

namespace Prilelia.Excelerator.Sage200.UI.Invoicing
{
    public class InvoicingPrintBrowse : BrowseExceleratorBase<InvoicePrintingSettings>
    {
        private readonly IInvoicingAPI _invoicingAPI;

        private bool _allRecordsSelected;

        /// <summary>
        /// getTheseInvoices is not stored in a field; the data-args lambda below captures it, so
        /// every data request uses the list the browse was created with.
        /// </summary>
        public InvoicingPrintBrowse(IBrowseExceleratorBaseParams browseExceleratorBaseParams,
            IInvoicingAPI invoicingAPI, List<InvoiceFetchDTO> getTheseInvoices, bool allRecordsSelected) :
            base(browseExceleratorBaseParams, "InvoicePrintBrowse")
        {
            if (invoicingAPI == null)
            {
                throw new ArgumentNullException(nameof(invoicingAPI));
            }

            _invoicingAPI = invoicingAPI;
            _allRecordsSelected = allRecordsSelected;

            HelpPage = S200HelpPages.HelpPageRoot + "/invoicing-print";
            // Runs once the base has created the view model, which is why ViewModel can be used
            // here but not earlier in the constructor.
            AfterViewModelInitialise = (_) =>
            {
                // Each data request builds new args from the captured invoice list and passes on
                // the field names that the base supplies through getFields.
                ViewModel.CreateBrowseDataArgs = getFields => new InvoicingDataServiceArgs(getTheseInvoices, true)
                {
                    GetTheseFields = getFields
                };

                // An empty selection takes the first layout in its list, while an existing choice
                // is kept. For example, with layouts A and B and nothing chosen, A becomes
                // selected.
                ViewModel.SourceDataChangedEvent += () =>
                {
                    var vm = ViewModel as InvoicingPrintVM;
                    
                    if (string.IsNullOrWhiteSpace(vm.SelectedInvoiceLayout) && vm.InvoiceLayoutList.Count > 0)
                    {
                        vm.SelectedInvoiceLayout = vm.InvoiceLayoutList[0];
                    }

                    if (string.IsNullOrWhiteSpace(vm.SelectedCreditNoteLayout) && vm.CreditNoteLayoutList.Count > 0)
                    {
                        vm.SelectedCreditNoteLayout = vm.CreditNoteLayoutList[0];
                    }

                    // Both notifications are raised even when the selection did not change, so
                    // bindings re-read the current values.
                    vm.RaisePropertyChanged(new System.ComponentModel.PropertyChangedEventArgs(nameof(vm.SelectedInvoiceLayout)));
                    vm.RaisePropertyChanged(new System.ComponentModel.PropertyChangedEventArgs(nameof(vm.SelectedCreditNoteLayout)));
                };
                
                ViewModel.BrowseHeadingText = "Please save any changes before printing.";
                // The caption and AllRecordsSelected follow the flag given at construction: true
                // asks the user to confirm the sheet's selection, and false asks them to pick
                // items.
                ViewModel.Caption = _allRecordsSelected ? "Confirm items selected on Sheet" : "Select items to print";
                ViewModel.AllRecordsSelected = _allRecordsSelected;

                return true;
            };
        }
        
        protected override bool RemoveOnSelected => true;

        protected override BasicBrowseViewModel ViewModelFactory()
        {
            return new InvoicingPrintVM(this, this.EventPublisher);
        }

        protected override AdvBrowseForm BrowseFormFactory()
        {
            return new InvoicingPrintForm();
        }

        protected override Func<BrowseGetDataArgs, Task<List<object>>> GetSourceData =>
            (args) =>
            {
                // Runs on a thread-pool task and fills the layout lists before the invoices are
                // fetched, so both lists are populated by the time the rows return.
                return Task.Run(() =>
                {
                    // The layouts are loaded on the first fetch only, so a refresh neither
                    // repeats them nor drops the layouts the user picked.
                    if (((InvoicingPrintVM) ViewModel).InvoiceLayoutList.Count == 0)
                        ((InvoicingPrintVM) ViewModel).InvoiceLayoutList.AddRange(_invoicingAPI.GetInvoicePrintLayouts());
                    if (((InvoicingPrintVM) ViewModel).CreditNoteLayoutList.Count == 0)
                        ((InvoicingPrintVM) ViewModel).CreditNoteLayoutList.AddRange(_invoicingAPI.GetCreditNotePrintLayouts());
                    // Rows are returned as plain objects because the base expects a List<object>.
                    return _invoicingAPI.GetInvoices(args).Cast<object>().ToList();
                });
            };

        protected override List<string> MandatoryFields
        {
            get
            {
                // Extends the list from the base with DocumentNo and DocumentType, which are also
                // the first two default fields.
                var fields = base.MandatoryFields;
                fields.AddRange(new[]{"DocumentNo"});
                fields.AddRange(new[]{"DocumentType"});
                return fields;
            }
        }

        protected override IDictionary<string, int> SetDefaultFields(IEnumerable<BrowseMetadata> allFields)
        {
            // Default columns, built with the AddField extension and then matched against all
            // available fields by SetDefaultFieldsToList.
            var getFields = new Dictionary<string, int>()
                .AddField("DocumentNo")
                .AddField("DocumentType")
                .AddField("Account")
                .AddField("AccountName")
                .AddField("Status")
                .AddField("AccountOrderNo")
                .AddField("DocumentDate");
           
            return base.SetDefaultFieldsToList(allFields, getFields);
        }

        protected override Task<List<BrowseMetadata>> InternalGetAvailableFields(BrowseServiceArgs serviceArgs)
        {
            return Task.Run(() =>
            {
                // Available fields come from InvoiceDTO's metadata, wrapped in a task to fit the
                // async signature.
                return base.InternalGetAvailableFieldsDTO<InvoiceDTO>();
            });
        }

        /// <summary>
        /// Multi-selection is both permitted and on by default, so several documents can be chosen
        /// at once.
        /// </summary>
        protected override bool GetAllowMultiSelection() => true;
        protected override bool DefaultMultiSelection => true;

        /// <summary>
        /// Creates the browse from just the invoice list and the flag; whatever implements it must
        /// supply the remaining constructor arguments.
        /// </summary>
        public delegate InvoicingPrintBrowse Factory(List<InvoiceFetchDTO>getTheseInvoices, bool allRecordsSelected);
    }
}
