/*
 * Exposes the sales ledger invoice server operations: it registers sales-specific data-access
 * objects and validators in InstancesManager, then serves tax codes, customers, project items and
 * permission checks from them. RegisterInstances must have run before CustomerSDAO is first read,
 * because the getter resolves the "ICustomerSDAO" key that method registers. Each public query
 * first calls RegisterInstancesAndReset and then delegates to a data-access object filtered for
 * sales. The group validator used for invoice checks is created directly and cached, not taken
 * from InstancesManager.
 */
using Prilelia.DTO.Base;
using Prilelia.Sage200.Finance.Server;
using Prilelia.Sage200.Finance.Server.LedgerInvoice;
using Prilelia.Sage200.Finance.Server.SalesLedger;
using Prilelia.Sage200.Finance.Server.Types;
using Prilelia.Sage200.Finance.Server.Types.SalesInvoice;
using Prilelia.Sage200.Finance.Server.Types.SalesLedger;
using Prilelia.Sage200.Finance.Server.Validation;
using Prilelia.Sage200.Finance.Server.Validation.Ledger;
using Prilelia.Sage200.Server;
using Prilelia.Sage200.SLInvoices.Server.Validation;
using Sage.Accounting.ProjectCosting;
using System.Collections.Generic;
using System.Runtime.Serialization;

namespace Prilelia.Sage200.SLInvoices.Server
{
    [DataContract]
    public partial class SalesInvoiceServerAPI : LedgerInvoiceServerAPI<SalesInvoiceBaseDTO,SalesInvoiceDTO>
    {
        /// <summary>
        /// Resolved on first read and cached in _customerSDAO, so later reads and a value given
        /// through the setter bypass InstancesManager.
        /// </summary>
        [IgnoreDataMember]
        public ICustomerSDAO CustomerSDAO
        {
            get
            {
                if (_customerSDAO == null)
                    _customerSDAO = InstancesManager.Resolve<ICustomerSDAO>("ICustomerSDAO");
                return _customerSDAO;
            }
            set
            {
                _customerSDAO = value;
            }
        }
        
        /// <summary>
        /// Runs the base registrations first and then adds the sales ones, each under a string key.
        /// A Resolve call must use the identical key; CustomerSDAO depends on the "ICustomerSDAO"
        /// entry here.
        /// </summary>
        public override void RegisterInstances()
        {
            base.RegisterInstances();
            InstancesManager.Register<ICustomerSDAO>("ICustomerSDAO", Finance.Server.SalesLedger.CustomerSDAO.GetInstance);
            // GetInstance is a static property, so each of these lines registers the one shared
            // validator object rather than a factory.
            InstancesManager.Register<DuplicateInvoiceValidator>("SalesDuplicateInvoiceValidator", DuplicateInvoiceValidator.GetInstance);
            InstancesManager.Register<SalesInvoiceDetailValidator>("SalesInvoiceDetailValidator", SalesInvoiceDetailValidator.GetInstance);
            InstancesManager.Register<SalesInvoiceFinalValidator>("SalesInvoiceFinalValidator", SalesInvoiceFinalValidator.GetInstance);
            InstancesManager.Register<SalesInvoiceValidator>("SalesInvoiceValidator", SalesInvoiceValidator.GetInstance);
            InstancesManager.Register<SalesInvoiceDetailsValidatorGroup>("TradingInstrumentDetailsGroupValidator", SalesInvoiceDetailsValidatorGroup.GetInstance);
            InstancesManager.Register<SalesInvoiceFinalValidatorGroup>("TradingInstrumentFinalGroupValidator", SalesInvoiceFinalValidatorGroup.GetInstance);
            InstancesManager.Register<SalesInvoiceItemValidatorGroup>("TradingInstrumentsGroupValidator", SalesInvoiceItemValidatorGroup.GetInstance);
            // These two validators get a fresh object created at registration time instead of
            // their shared instance.
            InstancesManager.Register<TaxAnalysisValidator>("TaxAnalysisValidator", new TaxAnalysisValidator());
            InstancesManager.Register<SLProjectAnalysisValidator>("ProjectAnalysisValidator",
                new SLProjectAnalysisValidator());
            InstancesManager.Register<SlProjectAnalysisValidatorGroup>("ProjectAnalysisValidatorGroup", SlProjectAnalysisValidatorGroup.GetInstance);
            InstancesManager.Register<SLTaxAnalysisValidatorGroup>("TaxAnalysisValidatorGroup", SLTaxAnalysisValidatorGroup.GetInstance);
        }
        /// <summary>
        /// The list is filtered to codes valid for sales invoices, which is a narrower filter than
        /// the Sales one used by TaxCodes below.
        /// </summary>
        public override List<CodeAndNameDTO> GetTaxCodes()
        {
            RegisterInstancesAndReset();
            return TaxAndTypeCodesSDAO.GetTaxCodes(TaxCodeFilter.SalesInvoice);
        }

        public override List<TaxCodeDTO> TaxCodes()
        {
            RegisterInstancesAndReset();
            return TaxAndTypeCodesSDAO.TaxCodes(TaxCodeFilter.Sales);
        }


        /// <summary>
        /// Delegates to CustomerSDAO, which resolves the registered data-access object on first
        /// use.
        /// </summary>
        public List<CustomerBrowseDTO> GetCustomers()
        {
            RegisterInstancesAndReset();
            return CustomerSDAO.GetCustomers(false);
        }

        /// <summary>
        /// Only returns items usable when project costing is posted from sales, for the given
        /// project code.
        /// </summary>
        public override List<ProjectItemForBrowse> GetProjectItems(string projectCode)
        {
            RegisterInstancesAndReset();
            return ProjectItemSDAO.GetProjectItems(projectCode, PCIntegrationOptionTypeEnum.PostProjectCostingInformationFromSales,false);
        }

        /// <summary>
        /// Created on first access and kept for the life of this API object.
        /// </summary>
        protected override TradingInstrumentGroupValidator<SalesInvoiceDTO> TradingInstrumentGroupValidator
        {
            get
            {
                if (_salesInvoiceGroupValidator == null)
                    _salesInvoiceGroupValidator = new SalesInvoiceGroupValidator();
                return _salesInvoiceGroupValidator;
            }
        }

        /// <summary>
        /// Permission is checked against the sales invoice form.
        /// </summary>
        public override bool CanAdd()
        {
            RegisterInstancesAndReset();
            return AuthorisationCheck.IsAllowed("Sage.MMS.SalesLedger.SalesInvoiceForm");
        }

        /// <summary>
        /// Permission is checked against the transaction enquiry form.
        /// </summary>
        public override bool CanEnquiry()
        {
            RegisterInstancesAndReset();
            return AuthorisationCheck.IsAllowed("Sage.MMS.SalesLedger.TransactionEnquiryForm");
        }

        /// <summary>
        /// Short-circuits: when CanAdd is true, CanEnquiry is not called.
        /// </summary>
        public override bool NeedAccess()
        {
            return CanAdd() || CanEnquiry();
        }

    }
}
