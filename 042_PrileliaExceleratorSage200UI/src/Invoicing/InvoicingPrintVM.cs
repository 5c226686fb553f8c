/*
 * Holds the print-browse screen's chosen invoice and credit note layouts and stores them with the
 * browse settings. InvoicePrintingSettings adds two layout names to the base settings. The view
 * model writes them when settings are built for saving and reads them back when stored settings
 * are applied. SaveSettings loads the stored settings first and saves again only when a layout
 * choice differs from what is stored.
 */
using Autofac.Events;
using Prilelia.DTO.Base.Interfaces;
using Prilelia.DTO.Base.Models;
using Prilelia.Excelerator.Sage200.UI.LedgerAllocation;
using Prilelia.Excelerator.UI.ViewModels;
using Prilelia.Wpf.Async;
using Prilelia.Wpf.Core;
using Prilelia.Wpf.Enums;
using Prilelia.Wpf.ViewModels;
using System;
using System.Threading.Tasks;

namespace Prilelia.Excelerator.Sage200.UI.Invoicing
{
    public class InvoicePrintingSettings : BrowseSettings
    {
        public string CreditNoteLayout {
            get;
            set;
        }
        public string InvoiceLayout {
            get;
            set;
        }
    }
    public class InvoicingPrintVM : BasicBrowseViewModel
    {
        private SynchronizedObservableCollection<string> _invoiceLayoutList;
        private SynchronizedObservableCollection<string> _creditNoteLayoutList;
        private string _selectedCreditNoteLayout;
        private string _selectedInvoiceLayout;

        /// <summary>
        /// Both layout lists start empty rather than null, so bindings to them have a collection
        /// from the outset.
        /// </summary>
        public InvoicingPrintVM(IBrowseService browseService, Autofac.Events.IEventPublisher eventPublisher) : base (browseService, eventPublisher)
        {
            _invoiceLayoutList = new SynchronizedObservableCollection<string>();
            _creditNoteLayoutList = new SynchronizedObservableCollection<string>();
        }
         
        public SynchronizedObservableCollection<string> InvoiceLayoutList
        {
            get
            {
                return _invoiceLayoutList;
            }
            set
            {
                SetPropertyValue(value, ref _invoiceLayoutList, "InvoiceLayoutList");
            }
        }         
        public SynchronizedObservableCollection<string> CreditNoteLayoutList
        {
            get
            {
                return _creditNoteLayoutList;
            }
            set
            {
                SetPropertyValue(value, ref _creditNoteLayoutList, "CreditNoteLayoutList");
            }
        }
        public string SelectedCreditNoteLayout
        {
            get
            {
                return _selectedCreditNoteLayout;
            }
            set
            {
                SetPropertyValue(value, ref _selectedCreditNoteLayout, "SelectedCreditNoteLayout");
            }
        }

        public string SelectedInvoiceLayout
        {
            get
            {
                return _selectedInvoiceLayout;
            }
            set
            {
                SetPropertyValue(value, ref _selectedInvoiceLayout, "SelectedInvoiceLayout");
            }
        }

        /// <summary>
        /// Relies on the base builder returning an InvoicePrintingSettings instance; the as cast
        /// yields null for any other type and the assignments below would then throw.
        /// </summary>
        protected override BrowseSettings CreateSaveSettings(System.Collections.Generic.IDictionary<string, int> fields)
        {
            var settings = base.CreateSaveSettings(fields) as InvoicePrintingSettings;

            settings.CreditNoteLayout = this.SelectedCreditNoteLayout;
            settings.InvoiceLayout = this.SelectedInvoiceLayout;
            return settings;
        }

        /// <summary>
        /// Base settings are applied first, then both layouts; a settings object of another type
        /// makes the casts null and these reads throw.
        /// </summary>
        protected override void CopySettingsToVM(BrowseSettings settings)
        {
            base.CopySettingsToVM(settings);
            this.SelectedInvoiceLayout = (settings as InvoicePrintingSettings).InvoiceLayout;
            this.SelectedCreditNoteLayout = (settings as InvoicePrintingSettings).CreditNoteLayout;
        }

        protected async Task SaveSettings()
        {
            var settings = await GetSettingsWithAdorner() as InvoicePrintingSettings;

            // Example: stored invoice layout A with A selected, and stored credit layout B with C
            // selected, leads to a save; if both match, nothing is written. The stored
            // visible-field map is passed to the save overload.
            if (settings.InvoiceLayout != SelectedInvoiceLayout || settings.CreditNoteLayout != SelectedCreditNoteLayout)
            {
                await SaveSettings(settings.VisibleFields);
            }
        }
    }
}
