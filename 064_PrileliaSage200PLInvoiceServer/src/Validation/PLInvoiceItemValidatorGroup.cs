/*
 * Holds the validators run for each purchase ledger invoice item: a PLInvoiceValidator and the
 * purchase ledger DuplicateInvoiceValidator. Both are resolved by name from InstancesManager the
 * first time the list is read. A shared instance is exposed through GetInstance and can be
 * discarded through Reset.
 */
using Prilelia.API.Common.Validation;
using Prilelia.Sage200.Server;
using Prilelia.Sage200.Server.Types.Interfaces;
using Prilelia.Sage200.Server.Validation;
using Prilelia.Sage200.Finance.Server;
using Prilelia.Sage200.Finance.Server.Validation.Ledger;
using Prilelia.Sage200.Finance.Server.Types;
using System.Collections.Generic;
using Prilelia.Sage200.Finance.Server.Validation;

namespace Prilelia.Sage200.PLInvoice.Server.Validation
{
    public class PLInvoiceItemValidatorGroup : DTOValidatorGroup, IReset
    {
        #region Fields
        private List<IDTOValidator> _validators = null;
        private static PLInvoiceItemValidatorGroup _instance = null;
        #endregion

        #region Properties
        override protected List<IDTOValidator> Validators
        {
            get
            {
                if (_validators == null)
                {
                    // List order is insertion order, so the invoice check comes first and the
                    // duplicate check second.
                    _validators = new List<IDTOValidator>();
                    _validators.Add((IDTOValidator)InstancesManager.Resolve<PLInvoiceValidator>("PLInvoiceValidator"));
                    // DuplicateInvoiceValidator here resolves to the class in this namespace, not
                    // the ledger one named in the using directives. That class reads invoices
                    // through PLInvoiceSDAO.
                    _validators.Add((IDTOValidator)InstancesManager.Resolve<DuplicateInvoiceValidator>("DuplicateInvoiceValidator"));
                }
                return _validators;
            }
        }


        /// <summary>
        /// Returns the shared group, creating it on first access.
        /// </summary>
        public static PLInvoiceItemValidatorGroup GetInstance
        {
            get
            {
                if (_instance == null)
                {
                    _instance = new PLInvoiceItemValidatorGroup();
                }
                return _instance;
            }
        }
        #endregion

        #region Methods



        #endregion

        #region IReset
        /// <summary>
        /// Clears only the static shared instance, so a group already handed out keeps its cached
        /// validators.
        /// </summary>
        public void Reset()
        {
            _instance = null;
        }
        #endregion

    }

}
