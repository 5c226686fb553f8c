/*
 * Collects the item-level checks for a sales invoice: the general invoice validator and the sales
 * ledger duplicate-invoice check. SalesInvoiceGroupValidator resolves this group under the key
 * TradingInstrumentsGroupValidator.
 */
using Prilelia.API.Common.Validation;
using Prilelia.Sage200.Server.Validation;
using System.Collections.Generic;
using Prilelia.Sage200.Server;


namespace Prilelia.Sage200.SLInvoices.Server.Validation
{
    public class SalesInvoiceItemValidatorGroup : DTOValidatorGroup
    {
        public SalesInvoiceItemValidatorGroup() { }

        protected override List<IDTOValidator> Validators
        {
            get
            {
                if (_validators == null)
                {
                    _validators = new List<IDTOValidator>();
                    // The list keeps the order in which entries are added, so this validator comes
                    // before the duplicate check.
                    _validators.Add(InstancesManager.Resolve<Prilelia.Sage200.SLInvoices.Server.Validation.SalesInvoiceValidator>("SalesInvoiceValidator"));
                    // The duplicate check is resolved under the sales-specific key
                    // SalesDuplicateInvoiceValidator rather than the class name.
                    _validators.Add(InstancesManager.Resolve<Prilelia.Sage200.SLInvoices.Server.Validation.DuplicateInvoiceValidator>("SalesDuplicateInvoiceValidator"));
                }
                return _validators;
            }
        }

        /// <summary>
        /// Creates the shared instance on first read and keeps it until Reset sets it back to null.
        /// </summary>
        public static SalesInvoiceItemValidatorGroup GetInstance
        {
            get
            {
                if (_instance == null)
                {
                    _instance = new SalesInvoiceItemValidatorGroup();
                }

                return _instance;
            }
        }

        /// <summary>
        /// Reset leaves the list cached on existing instances as it is; only new instances build
        /// their own list.
        /// </summary>
        public void Reset()
        {
            _instance = null;
        }
    }
}
