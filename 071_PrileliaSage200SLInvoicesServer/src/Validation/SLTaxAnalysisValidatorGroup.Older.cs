/*
 * Groups the checks run on the tax analysis of a sales invoice. Its one member is the shared
 * TaxAnalysisValidator, resolved by name. A single group instance is shared through GetInstance,
 * and Reset discards it so the next read builds a new one.
 */
using System.Collections.Generic;
using Prilelia.API.Common.Validation;
using Prilelia.Sage200.Finance.Server.Validation.Ledger;
using Prilelia.Sage200.Server;
using Prilelia.Sage200.Server.Types.Interfaces;
using Prilelia.Sage200.Server.Validation;

namespace Prilelia.Sage200.SLInvoices.Server.Validation
{
    public class SLTaxAnalysisValidatorGroup : DTOValidatorGroup, IReset
    {
        /// <summary>
        /// Filled on the first read of Validators and reused after that for this instance.
        /// </summary>
        private List<IDTOValidator> _validators;
        private static SLTaxAnalysisValidatorGroup _instance;

        public SLTaxAnalysisValidatorGroup() { }
        
        protected override List<IDTOValidator> Validators
        {
            get
            {
                if (_validators == null)
                {
                    _validators = new List<IDTOValidator>();
                    // Resolved once per group instance, so a new validator registered later is
                    // seen only after Reset.
                    _validators.Add(InstancesManager.Resolve<TaxAnalysisValidator>("TaxAnalysisValidator"));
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
        /// Clears only the static reference; objects already handed out keep their existing
        /// validator list.
        /// </summary>
        public void Reset()
        {
            _instance = null;
        }
    }
}
