/*
 * Groups the checks on sales invoice detail lines, currently the single
 * SalesInvoiceDetailValidator. The group shares one instance through GetInstance. Validators is
 * built lazily on first access, and Reset clears the shared instance so the next GetInstance
 * starts with an empty list that is resolved again.
 */
using System.Collections.Generic;
using Prilelia.API.Common.Validation;
using Prilelia.Sage200.Finance.Server.Validation;
using Prilelia.Sage200.Server;
using Prilelia.Sage200.Server.Types.Interfaces;
using Prilelia.Sage200.Server.Validation;

namespace Prilelia.Sage200.SLInvoices.Server.Validation
{
    public class SalesInvoiceDetailsValidatorGroup : DTOValidatorGroup, IReset
    {
        /// <summary>
        /// Null until Validators is first read, then holds the resolved validators for this group
        /// instance.
        /// </summary>
        private List<IDTOValidator> _validators;
        private static SalesInvoiceDetailsValidatorGroup _instance;

        public SalesInvoiceDetailsValidatorGroup() { }

        protected override List<IDTOValidator> Validators
        {
            get
            {
                if (_validators == null)
                {
                    _validators = new List<IDTOValidator>();
                    // The name passed to InstancesManager matches the type name of the requested
                    // validator.
                    _validators.Add(InstancesManager.Resolve<SalesInvoiceDetailValidator>("SalesInvoiceDetailValidator"));
                }
                return _validators;
            }
        }

        public static SalesInvoiceDetailsValidatorGroup GetInstance
        {
            get
            {
                if (_instance == null)
                {
                    _instance = new SalesInvoiceDetailsValidatorGroup();
                }
                return _instance;
            }
        }

        /// <summary>
        /// After this call, GetInstance returns a new group; callers that kept the old one still
        /// use it.
        /// </summary>
        public void Reset()
        {
            _instance = null;
        }
    }
}
