/*
 * Wraps the finance ledger tax-analysis validator in a validator group that has one entry, for
 * sales invoices. SalesInvoiceGroupValidator resolves this group from InstancesManager under the
 * key TaxAnalysisValidatorGroup.
 */
using Prilelia.API.Common.Validation;
using Prilelia.Sage200.Server;
using Prilelia.Sage200.Server.Validation;
using System.Collections.Generic;


namespace Prilelia.Sage200.SLInvoices.Server.Validation
{
    public class SLTaxAnalysisValidatorGroup : DTOValidatorGroup
    {
        public SLTaxAnalysisValidatorGroup() { }

        /// <summary>
        /// Builds the list on the first read for each instance, holding the validator resolved
        /// under the key TaxAnalysisValidator. Later reads return that same cached list.
        /// </summary>
        protected override List<IDTOValidator> Validators
        {
            get
            {
                if (_validators == null)
                {
                    _validators = new List<IDTOValidator>();
                    _validators.Add(InstancesManager.Resolve<Finance.Server.Validation.Ledger.TaxAnalysisValidator>("TaxAnalysisValidator"));
                }
                return _validators;
            }
        }

        public static SLTaxAnalysisValidatorGroup GetInstance
        {
            get
            {
                if (_instance == null)
                {
                    _instance = new SLTaxAnalysisValidatorGroup();
                }

                return _instance;
            }
        }

        /// <summary>
        /// Clears only the shared instance, so the next GetInstance read builds a new group. A list
        /// already cached on an existing instance is left untouched.
        /// </summary>
        public void Reset()
        {
            _instance = null;
        }
    }
}
