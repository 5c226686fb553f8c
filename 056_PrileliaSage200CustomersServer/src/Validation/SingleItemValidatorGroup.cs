/*
 * Groups customer validation for a single item, which here is made up only of the
 * CustomersDTOPropertyValidator passed to the constructor.
 */
using System.Collections.Generic;
using System.Linq;
using Prilelia.API.Common.Validation;
using Prilelia.API.Types;
using Prilelia.Sage200.Server.Validation;

namespace Prilelia.Sage200.Customers.Server.Validation
{
    public class SingleItemValidatorGroup : S200DTOValidatorGroup
    {
        private readonly IDTOValidator _customersDTOPropertyValidator;
        public SingleItemValidatorGroup (CustomersDTOPropertyValidator customersDTOPropertyValidator)
        {
            // Rejects a null validator at construction, because Validators would otherwise return
            // a list holding null.
            Ensure.IsNotNull(nameof(customersDTOPropertyValidator), customersDTOPropertyValidator);
            _customersDTOPropertyValidator = customersDTOPropertyValidator;
        }

        /// <summary>
        /// Builds a new one-element list on every read, so callers cannot change the group by
        /// editing the returned list.
        /// </summary>
        protected override List<IDTOValidator> Validators => new[]
        {
            _customersDTOPropertyValidator,

        }.ToList();

    }
}
