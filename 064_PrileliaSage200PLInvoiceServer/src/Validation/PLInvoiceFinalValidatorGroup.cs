/*
 * Holds the final-stage validators for a purchase ledger invoice. The list has one entry, a
 * PLInvoiceFinalValidator resolved from InstancesManager under the name PLInvoiceFinalValidator.
 * The list is built lazily and reused afterwards, and a shared instance is exposed that Reset can
 * discard.
 */
using Prilelia.API.Common.Validation;
using Prilelia.Sage200.Server;
using Prilelia.Sage200.Server.Types.Interfaces;
using Prilelia.Sage200.Server.Validation;
using Prilelia.Sage200.Finance.Server;
using Prilelia.Sage200.Finance.Server.Validation.Ledger;
using Prilelia.Sage200.Finance.Server.Types;
using System.Collections.Generic;

namespace Prilelia.Sage200.PLInvoice.Server.Validation
{
    public class PLInvoiceFinalValidatorGroup : DTOValidatorGroup, IReset
    {
        #region Fields
        private List<IDTOValidator> _validators = null;
        private static PLInvoiceFinalValidatorGroup _instance = null;
        #endregion

        #region Properties
        override protected List<IDTOValidator> Validators
        {
            get
            {
                // The list is filled once per group object, so later reads return the same list
                // and the same resolved validator.
                if (_validators == null)
                {
                    _validators = new List<IDTOValidator>();
                    _validators.Add((IDTOValidator)InstancesManager.Resolve<PLInvoiceFinalValidator>("PLInvoiceFinalValidator"));
                }
                return _validators;
            }
        }


        /// <summary>
        /// Returns the shared group, creating it on first access.
        /// </summary>
        public static PLInvoiceFinalValidatorGroup GetInstance
        {
            get
            {
                if (_instance == null)
                {
                    _instance = new PLInvoiceFinalValidatorGroup();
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
        /// with an unfilled list, while a group already handed out keeps its cached validators.
        /// </summary>
        public void Reset()
        {
            _instance = null;
        }
        #endregion

    }

}
