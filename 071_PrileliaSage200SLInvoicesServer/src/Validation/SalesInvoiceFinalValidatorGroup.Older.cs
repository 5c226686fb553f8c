/*
 * Holds the last-stage checks for a sales invoice, consisting only of SalesInvoiceFinalValidator.
 * GetInstance hands out one shared group. The validator list is resolved on first use, and Reset
 * drops the shared group so that a later GetInstance rebuilds both the group and its list.
 */
using System.Collections.Generic;
using Prilelia.API.Common.Validation;
using Prilelia.Sage200.Server;
using Prilelia.Sage200.Server.Types.Interfaces;
using Prilelia.Sage200.Server.Validation;

namespace Prilelia.Sage200.SLInvoices.Server.Validation
{
    public class SalesInvoiceFinalValidatorGroup : DTOValidatorGroup, IReset
    {
        /// <summary>
        /// Created lazily in Validators; stays null until that property is read.
        /// </summary>
        private List<IDTOValidator> _validators;
        private static SalesInvoiceFinalValidatorGroup _instance;

        public SalesInvoiceFinalValidatorGroup() { }

        protected override List<IDTOValidator> Validators
        {
            get
            {
                if (_validators == null)
                {
                    _validators = new List<IDTOValidator>();
                    // Taken from InstancesManager by name, so it may differ from the shared
                    // SalesInvoiceFinalValidator.GetInstance object.
                    _validators.Add(InstancesManager.Resolve<SalesInvoiceFinalValidator>("SalesInvoiceFinalValidator"));
                }
                return _validators;
            }
        }

        public static SalesInvoiceFinalValidatorGroup GetInstance
        {
            get
            {
                if (_instance == null)
                {
                    _instance = new SalesInvoiceFinalValidatorGroup();
                }
                return _instance;
            }
        }

        /// <summary>
        /// Nulls the static field only; the current object's validator list is left as it is.
        /// </summary>
        public void Reset()
        {
            _instance = null;
        }
    }
}
