/*
 * Acts as the supplier-specific entry point to the sheet workflow. It binds the trader base class
 * to supplier DTO types and supplies the module, program name and help pages. It exposes download,
 * delete and print commands that check preconditions and then hand off to inherited operations.
 * GetReference gives the base class a key for a loaded business object.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Prilelia.DTO.Base;
using Prilelia.DTO.Base.Core;
using Prilelia.Excelerator.Core;
using Prilelia.Excelerator.Sage200.Finance;
using Prilelia.Excelerator.Sage200.Services.Trader;
using Prilelia.Excelerator.Types.Events;
using Prilelia.Excelerator.Types.Interfaces;
using Prilelia.Sage200.Finance.Server.Types;
using Prilelia.Sage200.Finance.Server.Types.PurchaseLedger;
using Prilelia.Sage200.Finance.Types;
using Prilelia.Sage200.Types.Interfaces;

namespace Prilelia.Excelerator.Sage200.Suppliers
{
    public class Excelerator : TraderExcelerator<SupplierDTO, SupplierBaseDTO, SupplierBrowseDTO>
    {
        public Excelerator(IS200MasterExceleratorServiceAggregate serviceAggregate) : base(serviceAggregate)
        {
        }

        protected override ModuleTypeEnum CurrentModule => ModuleTypeEnum.Suppliers;
        protected override string DeletionHelpPage => "https://help.vendor.example/articles/#!sage-200-excelerator-online-help-publication/suppliers-delete";
        protected override string OptionsHelpPage => "https://help.vendor.example/articles/#!sage-200-excelerator-online-help-publication/suppliers-options";
        protected override string HelpFileName => "https://help.vendor.example";
        protected override string PopulateHelpPage => "https://help.vendor.example/articles/#!sage-200-excelerator-online-help-publication/suppliers-populate";
        protected override string ValidationHelpPage => "https://help.vendor.example/articles/#!sage-200-excelerator-online-help-publication/suppliers-validate";
        protected override string ProgramName => "Sage200 Suppliers Excelerator";

        /// <summary>
        /// Returns the account reference of the first supplier in the list. An empty list yields an
        /// empty string, and a dto that is not a SupplierBaseDTO throws InvalidCastException.
        /// </summary>
        protected override string GetReference(IMainBusinessObject dto)
        {
            return ((SupplierBaseDTO)dto).SupplierList.Count != 0 ? ((SupplierBaseDTO)dto).SupplierList[0].AccountReference : string.Empty;
        }

        public void DownloadSupplier()
        {
            // Download runs only when the proxy reports enquiry permission. Otherwise a business
            // error event is published and nothing is fetched.
            if (Proxy.CanEnquire())
                Download();
            else
                EventPublisher.Publish(new BusinessErrorEvent("You cannot download supplier(s) because this feature is disabled in Sage. Please contact Sage Administrator. ", ""));
        }

        public void PutSupplierToSheet(List<SupplierDTO> selectedData, int startIndex)
        {
            try
            {
                ShowProgress("Putting data");
            }
            catch (Exception ex)
            {
                HideProgress();
                HandleAppException(ex);
            }
            finally
            {
                HideProgress();
            }
        }

        public void DeleteSupplier()
        {
            // Range validation runs first. If it returns any error, the method returns before the
            // sheet is loaded, so nothing is deleted.
            IEnumerable<ErrorMessageDTO> errForFields = ValidateRanges();

            if (errForFields.Any())
                return;

            // The whole sheet is loaded, cast to SupplierBaseDTO and handed to the inherited
            // Delete.
            Delete((SupplierBaseDTO)ExceleratorServicesBase.LoadSheet());
        }

        public void Print()
        {
            // Printing is delegated entirely to the inherited InternalPrintItems.
            InternalPrintItems();
        }
    }

}
