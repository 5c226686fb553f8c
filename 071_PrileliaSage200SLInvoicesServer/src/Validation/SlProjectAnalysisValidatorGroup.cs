/*
 * Wraps the sales ledger project-analysis validator in a validator group with one entry.
 * SalesInvoiceGroupValidator resolves this group under the key ProjectAnalysisValidatorGroup.
 */
using Prilelia.API.Common.Validation;
using Prilelia.Sage200.Server;
using Prilelia.Sage200.Server.Validation;
using System.Collections.Generic;

namespace Prilelia.Sage200.SLInvoices.Server.Validation
{
    public class SlProjectAnalysisValidatorGroup : DTOValidatorGroup
    {
        public SlProjectAnalysisValidatorGroup() { }

        /// <summary>
        /// Builds the list once for each instance, with the validator resolved under the generic
        /// key ProjectAnalysisValidator, and reuses it on later reads.
        /// </summary>
        protected override List<IDTOValidator> Validators
        {
            get
            {
                if (_validators == null)
                {
                    _validators = new List<IDTOValidator>();
                    _validators.Add(InstancesManager.Resolve<Prilelia.Sage200.SLInvoices.Server.Validation.SLProjectAnalysisValidator>("ProjectAnalysisValidator"));
                }
                return _validators;
            }
        }

        /// <summary>
        /// Creates the shared instance lazily and returns that same object until Reset clears the
        /// reference.
        /// </summary>
        public static SlProjectAnalysisValidatorGroup GetInstance
        {
            get
            {
                if (_instance == null)
                {
                    _instance = new SlProjectAnalysisValidatorGroup();
                }

                return _instance;
            }
        }

        /// <summary>
        /// Nulls only the shared reference, so the next GetInstance read constructs a fresh group.
        /// </summary>
        public void Reset()
        {
            _instance = null;
        }
    }
}
