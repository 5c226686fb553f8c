/*
 * Holds the final, whole-invoice check for sales invoices as a validator group with one entry.
 * SalesInvoiceGroupValidator resolves this group under the key
 * TradingInstrumentFinalGroupValidator.
 */
using Prilelia.API.Common.Validation;
using Prilelia.Sage200.Server;
using Prilelia.Sage200.Server.Validation;
using System.Collections.Generic;


namespace Prilelia.Sage200.SLInvoices.Server.Validation
{
    public class SalesInvoiceFinalValidatorGroup : DTOValidatorGroup
    {
        public SalesInvoiceFinalValidatorGroup() { }

        protected override List<IDTOValidator> Validators
        {
            get
            {
                if (_validators == null)
                {
                    _validators = new List<IDTOValidator>();
                    // The explicit cast fails with InvalidCastException at this first read if the
                    // resolved object is not an IDTOValidator.
                    _validators.Add((IDTOValidator)InstancesManager.Resolve<SalesInvoiceFinalValidator>("SalesInvoiceFinalValidator"));
                }
                return _validators;
            }
        }

        /// <summary>
        /// Creates the shared instance lazily and returns it on every read until Reset is called.
        /// </summary>
        public static SalesInvoiceFinalValidatorGroup GetInstance
        {
            get
            {
                if (_instance == null)
                {
                    _instance = new SalesInvoiceFinalValidatorGroup();
                }

                return _instance;
            }
        }

        /// <summary>
        /// Only the shared reference is dropped; the validator list cached inside an existing
        /// instance is not rebuilt.
        /// </summary>
        public void Reset()
        {
            _instance = null;
        }
    }
}
