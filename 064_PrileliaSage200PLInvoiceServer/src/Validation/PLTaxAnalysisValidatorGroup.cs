/*
 * Holds the tax analysis validators for a purchase ledger invoice. The list has one entry, the
 * ledger TaxAnalysisValidator resolved from InstancesManager under the name TaxAnalysisValidator.
 * The list is built on first read and reused afterwards.
 */
using Prilelia.API.Common.Validation;
using Prilelia.Sage200.Server;
using Prilelia.Sage200.Server.Types.Interfaces;
using Prilelia.Sage200.Server.Validation;
using System.Collections.Generic;

namespace Prilelia.Sage200.PLInvoice.Server.Validation
{
    public class PLTaxAnalysisValidatorGroup : DTOValidatorGroup, IReset
    {
        #region Fields
        private List<IDTOValidator> _validators = null;
        private static PLTaxAnalysisValidatorGroup _instance = null;
        #endregion

        #region Properties
        override protected List<IDTOValidator> Validators
        {
            get
            {
                if (_validators == null)
                {
                    _validators = new List<IDTOValidator>();
                    // The type is written with the Finance.Server.Validation.Ledger prefix, so the
                    // ledger's TaxAnalysisValidator is used directly rather than a purchase ledger
                    // subclass.
                    _validators.Add((IDTOValidator)InstancesManager.Resolve<Finance.Server.Validation.Ledger.TaxAnalysisValidator>("TaxAnalysisValidator"));
                }
                return _validators;
            }
        }


        /// <summary>
        /// Returns the shared group, creating it on first access.
        /// </summary>
        public static PLTaxAnalysisValidatorGroup GetInstance
        {
            get
            {
                if (_instance == null)
                {
                    _instance = new PLTaxAnalysisValidatorGroup();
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
