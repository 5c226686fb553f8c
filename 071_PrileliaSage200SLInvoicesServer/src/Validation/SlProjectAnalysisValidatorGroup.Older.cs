/*
 * Groups the project analysis checks for sales invoices, using a single
 * SLProjectAnalysisValidator. The group shares one instance through GetInstance. Its validator
 * list is resolved on first access, and Reset drops the shared instance so that a later
 * GetInstance rebuilds it.
 */
using System.Collections.Generic;
using Prilelia.API.Common.Validation;
using Prilelia.Sage200.Server;
using Prilelia.Sage200.Server.Types.Interfaces;
using Prilelia.Sage200.Server.Validation;

namespace Prilelia.Sage200.SLInvoices.Server.Validation
{
    public class SlProjectAnalysisValidatorGroup : DTOValidatorGroup, IReset
    {
        /// <summary>
        /// Stays null until Validators is read, then caches the resolved validator for this
        /// instance.
        /// </summary>
        private List<IDTOValidator> _validators;
        private static SlProjectAnalysisValidatorGroup _instance;

        public SlProjectAnalysisValidatorGroup() { }

        protected override List<IDTOValidator> Validators
        {
            get
            {
                if (_validators == null)
                {
                    _validators = new List<IDTOValidator>();
                    // The key "ProjectAnalysisValidator" has no SL prefix, unlike the type
                    // SLProjectAnalysisValidator requested under it.
                    _validators.Add(InstancesManager.Resolve<SLProjectAnalysisValidator>("ProjectAnalysisValidator"));
                }
                return _validators;
            }
        }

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
        /// Clears only the static field; groups already obtained keep their validator list.
        /// </summary>
        public void Reset()
        {
            _instance = null;
        }
    }
}
