/*
 * Holds the project analysis validators for a purchase ledger invoice. The list has one entry, a
 * PLProjectAnalysisValidator resolved from InstancesManager under the name
 * ProjectAnalysisValidator. The list is built on first read and reused afterwards.
 */
using Prilelia.API.Common.Validation;
using Prilelia.Sage200.Server;
using Prilelia.Sage200.Server.Types.Interfaces;
using Prilelia.Sage200.Server.Validation;
using System.Collections.Generic;

namespace Prilelia.Sage200.PLInvoice.Server.Validation
{
    public class PLProjectAnalysisValidatorGroup : DTOValidatorGroup, IReset
    {
        #region Fields
        private List<IDTOValidator> _validators = null;
        private static PLProjectAnalysisValidatorGroup _instance = null;
        #endregion

        #region Properties
        override protected List<IDTOValidator> Validators
        {
            get
            {
                if (_validators == null)
                {
                    _validators = new List<IDTOValidator>();
                    // The resolution name ProjectAnalysisValidator is not the type name
                    // PLProjectAnalysisValidator.
                    _validators.Add((IDTOValidator)InstancesManager.Resolve<PLProjectAnalysisValidator>("ProjectAnalysisValidator"));
                }
                return _validators;
            }
        }


        /// <summary>
        /// Returns the shared group, creating it on first access.
        /// </summary>
        public static PLProjectAnalysisValidatorGroup GetInstance
        {
            get
            {
                if (_instance == null)
                {
                    _instance = new PLProjectAnalysisValidatorGroup();
                }
                return _instance;
            }
        }
        #endregion

        #region Methods



        #endregion

        #region IReset
        /// <summary>
        /// Clears only the static shared instance, so the next GetInstance read builds a new group
        /// while existing groups keep their lists.
        /// </summary>
        public void Reset()
        {
            _instance = null;
        }
        #endregion

    }

}
