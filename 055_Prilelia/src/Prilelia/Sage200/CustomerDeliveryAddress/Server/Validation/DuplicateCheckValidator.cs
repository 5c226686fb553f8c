/*
 * Fails a delivery-address DTO when its item list holds repeated descriptions or more than one
 * default address. It checks descriptions first and returns on the first failure, so at most one
 * message is added per call.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.ComponentModel;
using Prilelia.Sage200.Finance.Server.Types.CustomerDeliveryAddress;
using Prilelia.Sage200.Server.Validation;

namespace Prilelia.Sage200.CustomerDeliveryAddress.Server.Validation
{
    public class DuplicateCheckValidator : DTOValidatorBase<CustomerDeliveryAddressDTO>
    {

        protected override bool InternalValidate(CustomerDeliveryAddressDTO objectToValidate)
        {
            // check duplicate description
            var duplicateDescription = new List<string>();
            // Groups use default string equality, so matching is case-sensitive and items with a
            // null Description form one group. For example, descriptions "Home", "Work", "Home"
            // produce one group, and the message below reads "Home".
            var duplicateChar = objectToValidate.CustomerDeliveryAddressItemList.GroupBy(i => i.Description).Where(g => g.Count() > 1).ToList();

            if (duplicateChar.Count() > 0)
            {
                foreach (var key in duplicateChar)
                {
                    duplicateDescription.Add(key.Key);
                }

                AddMessage("DuplicateCheckValidator.DuplicateItems", string.Join(",", duplicateDescription));
                return false;
            }

            // This is reached only when every description is unique.
            if (!DuplicateDefaultAddress(objectToValidate))
            {
                return false;
            }

            return true;
        }

        private bool DuplicateDefaultAddress(CustomerDeliveryAddressDTO objectToValidate)
        {
            // check duplicate default address - if theres more than one default, then error
            var duplicateDefault = new List<string>();
            // Only the exact string "Y" counts as default, so "y" or "Yes" is not counted.
            var countDefault = objectToValidate.CustomerDeliveryAddressItemList.Where(i => i.IsDefault == "Y").ToList();

            if (countDefault.ToList().Count > 1)
            {

                AddMessage("DuplicateCheckValidator.DuplicateDefault", string.Join(",", duplicateDefault));
                return false;
            }

            return true;

        }
    }
}
