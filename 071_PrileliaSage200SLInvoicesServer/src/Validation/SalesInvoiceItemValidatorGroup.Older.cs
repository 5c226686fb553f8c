/*
 * Collects the header-level checks for a sales invoice: the general SalesInvoiceValidator,
 * followed by the sales form of the duplicate invoice check. There is one shared group, returned
 * by GetInstance. The list is resolved on first access, and Reset drops the shared group so that
 * the next GetInstance resolves the list again.
 */
using System.Collections.Generic;
using Prilelia.API.Common.Validation;
using Prilelia.Sage200.Server;
using Prilelia.Sage200.Server.Types.Interfaces;
using Prilelia.Sage200.Server.Validation;

namespace Prilelia.Sage200.SLInvoices.Server.Validation
{
    public class SalesInvoiceItemValidatorGroup : DTOValidatorGroup, IReset
    {
        /// <summary>
        /// Holds the two validators after Validators is first read; stays null before that.
        /// </summary>
        private List<IDTOValidator> _validators;
        private static SalesInvoiceItemValidatorGroup _instance;

        public SalesInvoiceItemValidatorGroup() { }

        protected override List<IDTOValidator> Validators
        {
            get
            {
                if (_validators == null)
                {
                    _validators = new List<IDTOValidator>();
                    // Added first, so it sits ahead of the duplicate check in the list.
                    _validators.Add(InstancesManager.Resolve<SalesInvoiceValidator>("SalesInvoiceValidator"));
                    // The key "SalesDuplicateInvoiceValidator" differs from the class name
                    // DuplicateInvoiceValidator, and both must match the InstancesManager
                    // registration.
                    _validators.Add(InstancesManager.Resolve<DuplicateInvoiceValidator>("SalesDuplicateInvoiceValidator"));
                }
                return _validators;
            }
        }

        public static SalesInvoiceItemValidatorGroup GetInstance
        {
            get
            {
                if (_instance == null)
                {
                    _instance = new SalesInvoiceItemValidatorGroup();
                }
                return _instance;
            }
        }

        /// <summary>
        /// Drops only the static reference, so the next GetInstance builds a new group with its own
        /// list.
        /// </summary>
        public void Reset()
        {
            _instance = null;
        }
    }
}
