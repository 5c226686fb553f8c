/*
 * Customer specialization of the trader Excelerator. It supplies the module identity, program name
 * and help page locations, and adds entry points for download, delete, print and put-to-sheet.
 * Download runs only when the proxy permits enquiries; otherwise it publishes a business error
 * event. Delete runs only when range validation reports nothing, and then loads the sheet and
 * passes it on as a CustomerBaseDTO.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Prilelia.DTO.Base;
using Prilelia.DTO.Base.Core;
using Prilelia.Excelerator.Sage200.Finance;
using Prilelia.Excelerator.Sage200.Finance.Printing;
using Prilelia.Excelerator.Sage200.Services.Trader;
using Prilelia.Excelerator.Sage200.Types.Interfaces;
using Prilelia.Excelerator.Types;
using Prilelia.Excelerator.Types.Events;
using Prilelia.Excelerator.UI.Printing;
using Prilelia.Sage200.Finance.Server.Types.SalesLedger;
using Prilelia.Sage200.Types.Interfaces;

namespace Prilelia.Excelerator.Sage200.Customers
{
    public class Excelerator : TraderExcelerator<CustomerDTO, CustomerBaseDTO, CustomerBrowseDTO>
    {
        public Excelerator(IS200MasterExceleratorServiceAggregate serviceAggregate) : base(serviceAggregate)
        {
        }

        protected override ModuleTypeEnum CurrentModule => ModuleTypeEnum.Customers;

        protected override string DeletionHelpPage => "https://help.vendor.example/articles/#!sage-200-excelerator-online-help-publication/customers-delete";

        protected override string OptionsHelpPage => "https://help.vendor.example/articles/#!sage-200-excelerator-online-help-publication/customers-options";

        protected override string HelpFileName => "Sage200Customers.html";

        protected override string PopulateHelpPage => "https://help.vendor.example/articles/#!sage-200-excelerator-online-help-publication/customer-populate";

        protected override string ProgramName => "Sage200 Customers Excelerator";

        protected override string ValidationHelpPage => "https://help.vendor.example/articles/#!sage-200-excelerator-online-help-publication/customers-validate";

        /// <summary>
        /// Joins the codes in the DTO's customer list with commas. For example, codes A1 and B2
        /// give "A1,B2", and an empty list gives an empty string. The argument must be a
        /// CustomerBaseDTO or the cast throws.
        /// </summary>
        protected override string GetReference(IMainBusinessObject dto)
        {
            if (((CustomerBaseDTO)dto).CustomerList.Count == 0)
            {
                return string.Empty;
            }
            return string.Join(",", ((CustomerBaseDTO)dto).CustomerList.Select(c => c.Code));
        }
     
        public void DownloadCustomer()
        {
            // When enquiries are not allowed, the user is told through a published
            // BusinessErrorEvent instead of an exception.
            if (Proxy.CanEnquire())
            {
                Download();
            }
            else
            {
                var ev = new BusinessErrorEvent("You cannot download customer(s) because this feature is disabled in Sage. Please contact Sage Administrator. ", "");
                EventPublisher.Publish(ev);
            }
        }

        public void PutCustomerToSheet(List<CustomerDTO> selectedData, int startIndex)
        {
            // HideProgress in finally runs on every path. An exception from ShowProgress goes to
            // HandleAppException rather than propagating to the caller.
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

        public void DeleteCustomers()
        {
            // Any result from ValidateRanges stops deletion, so nothing is deleted while a range
            // has a validation problem.
            if (ValidateRanges().Any())
            {
                return;
            }

            Delete((CustomerBaseDTO)ExceleratorServicesBase.LoadSheet());
        }       

        public void Print()
        {           
            // Delegates entirely to the base class's item printing.
            InternalPrintItems();
        }
    }
}
