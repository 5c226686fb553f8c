/*
 * Holds the detail-level validators for a purchase ledger invoice. The list has one entry, a
 * PLInvoiceDetailValidator resolved from InstancesManager under the name PLInvoiceDetailValidator,
 * and it is built the first time the list is read.
 */
using Prilelia.API.Common.Validation;
using Prilelia.Sage200.Server;
using Prilelia.Sage200.Server.Types.Interfaces;
using Prilelia.Sage200.Server.Validation;
using System.Collections.Generic;

namespace Prilelia.Sage200.PLInvoice.Server.Validation
{
    public class PLInvoiceDetailsValidatorGroup : DTOValidatorGroup, IReset
    {
        #region Fields
        private List<IDTOValidator> _validators = null;
        private static PLInvoiceDetailsValidatorGroup _instance = null;
        #endregion

        #region Properties
        override protected List<IDTOValidator> Validators
        {
            get
            {
                // The list is filled once per group object and then reused on every later read.
                if (_validators == null)
                {
                    _validators = new List<IDTOValidator>();
                    _validators.Add((IDTOValidator)InstancesManager.Resolve<PLInvoiceDetailValidator>("PLInvoiceDetailValidator"));
                }
                return _validators;
            }
        }


        /// <summary>
        /// Returns the shared group, creating it on first access.
        /// </summary>
        public static PLInvoiceDetailsValidatorGroup GetInstance
        {
            get
            {
                if (_instance == null)
                {
                    _instance = new PLInvoiceDetailsValidatorGroup();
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
