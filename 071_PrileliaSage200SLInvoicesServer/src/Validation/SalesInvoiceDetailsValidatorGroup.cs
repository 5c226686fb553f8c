/*
 * Groups the per-line checks for sales invoices, holding one SalesInvoiceDetailValidator.
 * SalesInvoiceGroupValidator resolves this group under the key
 * TradingInstrumentDetailsGroupValidator and uses it as its details sub-group.
 */
using Prilelia.API.Common.Validation;
using Prilelia.Sage200.Server;
using Prilelia.Sage200.Server.Validation;
using System.Collections.Generic;


namespace Prilelia.Sage200.SLInvoices.Server.Validation
{
    public class SalesInvoiceDetailsValidatorGroup : DTOValidatorGroup
    {
        public SalesInvoiceDetailsValidatorGroup() { }
        protected override List<IDTOValidator> Validators
        {
            get
            {
                if (_validators == null)
                {
                    _validators = new List<IDTOValidator>();
                    // The explicit cast throws InvalidCastException on the first read of the list
                    // if the resolved object does not implement IDTOValidator.
                    _validators.Add((IDTOValidator)InstancesManager.Resolve<SalesInvoiceDetailValidator>("SalesInvoiceDetailValidator"));
                }
                return _validators;
            }
        }

        /// <summary>
        /// Creates the shared instance on first read and returns that same object until Reset sets
        /// it back to null.
        /// </summary>
        public static SalesInvoiceDetailsValidatorGroup GetInstance
        {
            get
            {
                if (_instance == null)
                {
                    _instance = new SalesInvoiceDetailsValidatorGroup();
                }

                return _instance;
            }
        }

        /// <summary>
        /// Since Reset is an instance method, a caller needs some instance before it can clear the
        /// shared one.
        /// </summary>
        public void Reset()
        {
            _instance = null;
        }
    }
}
