/*
 * A browse view model for a transaction enquiry that adds a ReverseSign option and keeps it in its
 * browse settings. CreateSaveSettings and CopySettingsToVM carry the flag between the view model
 * and NLTransactionEnquirySettings by casting the base result. The base must therefore produce
 * that settings type, because any other type gives null and the flag access throws. When OK is
 * selected, the stored settings are fetched first and saved again only if the flag differs, and
 * then the base OK handling runs.
 */
using Autofac.Events;
using Prilelia.DTO.Base.Interfaces;
using Prilelia.Excelerator.UI.ViewModels;
using Prilelia.Wpf.Enums;
using Prilelia.Wpf.ViewModels;

namespace Prilelia.Excelerator.Sage200.NLJournals.TransactionEnquiry
{
    using System;
    using System.Collections.Generic;
    using System.Threading.Tasks;
    using Prilelia.DTO.Base.Models;
    using Prilelia.Excelerator.UI;
    using Prilelia.Excelerator.UI.Views;

    public class NLTransactionEnquiryVM : BasicBrowseViewModel
    {
        private bool _reverseSign;

        public NLTransactionEnquiryVM(IBrowseService browseService, IEventPublisher eventPublisher) : base(browseService, eventPublisher)
		{
            Caption = "Transaction Enquiry";
            AlwaysGetSelectedData = true;
		}



        protected override async Task OnOkSelected()
        {
            // Saving comes first, so the settings are written before the base OK handling
            // proceeds.
            await SaveSettings();
            await base.OnOkSelected();
        }

        public override async Task LoadInitialData()
		{

			await base.LoadInitialData();

		}


        public bool ReverseSign { get => _reverseSign; set => SetPropertyValue(value, ref _reverseSign); }

        protected override BrowseSettings CreateSaveSettings(IDictionary<string, int> fields)
        {
            var settings = base.CreateSaveSettings(fields) as NLTransactionEnquirySettings;
            settings.ReverseSign = this.ReverseSign;

            return settings;
        }

        protected override void CopySettingsToVM(BrowseSettings settings)
        {
            base.CopySettingsToVM(settings);
            this.ReverseSign = (settings as NLTransactionEnquirySettings).ReverseSign;
        }

        protected async Task SaveSettings()
        {
            var settings = await GetSettingsWithAdorner() as NLTransactionEnquirySettings;
            // Only a changed flag triggers a save, and the stored VisibleFields are passed back
            // unchanged.
            if (settings.ReverseSign != this.ReverseSign)
            {
                // Save whole settings object again
                await base.SaveSettings(settings.VisibleFields);
            }
        }
    }
}
