/*
 * Applies the base property validation to CustomerDTO, taking its metadata definition from a
 * delegate.
 */
using System;
using Prilelia.Sage200.Finance.Server.Types.SalesLedger;
using Prilelia.Sage200.Server.Validation;

// ReSharper disable once CheckNamespace
namespace Prilelia.Sage200.Customers.Server.Validation
{
    public class CustomersDTOPropertyValidator : DTOPropertyValidatorBase<CustomerDTO>
    {
        /// <summary>
        /// The delegate is passed on unchanged to the base class.
        /// </summary>
        public CustomersDTOPropertyValidator(Func<API.Types.MetaData.MetaDataDefinition> metaDataFunc) :
            base(metaDataFunc)
        {
        }
    }
}
