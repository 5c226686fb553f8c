/*
 * Warns when customer delivery addresses already stored for the customer have no matching item in
 * the incoming DTO. It collects the item indexes, loads the stored addresses filtered by the
 * customer held in SageObject, maps each one by its 1-based position, and queues the unmatched
 * ones in ItemsToDelete. If any are queued, a warning offers Delete or DontDelete.
 * OnWarningIgnored turns the chosen option into the DeleteNonExistingLine flag.
 */
using Prilelia.DTO.Base;
using Prilelia.Sage200.Finance.Server.Types.CustomerDeliveryAddress;
using Prilelia.Sage200.Server.Types;
using Prilelia.Sage200.Server.Validation;
using Sage.Accounting.SOP;
using Sage.ObjectStore;
using System.Collections.Generic;
using System.Linq;

namespace Prilelia.Sage200.CustomerDeliveryAddress.Server.Validation
{
    public class MissingItemsValidator : DTOWarningValidator<CustomerDeliveryAddressDTO>
    {
        public MissingItemsValidator(IValidatorServiceAggregate validatorServiceAggregate) : base(validatorServiceAggregate)
        {

        }

        /// <summary>
        /// internal validation pass, to be overridden wherever needed
        /// </summary>
        /// <param name="objectToValidate"></param>
        /// <returns></returns>
        protected override bool InternalValidate(CustomerDeliveryAddressDTO objectToValidate)
        {
            // Items without an Index are left out, so they never count as a match for a stored
            // address.
            var idxs = new List<int>();

            foreach (var c in objectToValidate.CustomerDeliveryAddressItemList)
            {
                if (c.Index.HasValue)
                    idxs.Add(c.Index.Value);
            }

            var lines = new CustDeliveryAddresses();
            lines.Query.Filters.Add(new Filter("CustomerDbKey", objectToValidate.SageObject));

            foreach (var line in lines)
            {
                // Positions are 1-based. For example, with three stored addresses and items
                // indexed 1 and 3, the address at position 2 goes into ItemsToDelete.
                var idx = lines.IndexOf(line) + 1;
                // Every stored address is mapped, whether or not it is matched.
                objectToValidate.DescriptionSageMapping.Add(idx, line);
                if (!idxs.Contains(idx))
                    objectToValidate.ItemsToDelete.Add(line);
            }


            if (objectToValidate.ItemsToDelete.Count > 0)
            {
                var options = new WarningOption[]
                {
                    new WarningOption("Delete", "Delete all missing delivery address from this customer" ),
                    new WarningOption("DontDelete", "Don't delete all missing delivery address from this customer"),
                }.ToList();

                var warning = CreateWarningMessageDTO(objectToValidate, "MissingItemsValidator.MissingDelAddress",
                    new[]
                    {
                         objectToValidate.AccountReference
                    }, options, 0, null);
                // Apply-to-all is only offered when the DTO has more than one item.
                warning.AllowApplyToAll = objectToValidate.CustomerDeliveryAddressItemList.Count > 1;
                // Validation fails unless IgnoreWarning returns true for this warning.
                if (!IgnoreWarning(objectToValidate, warning))
                    return false;
            }
            return true;
        }

        protected override void OnWarningIgnored(WarningOption optionChosen, WarningMessageDTO warning,
            CustomerDeliveryAddressDTO objectToValidate)
        {
            // A null Id or any other Id matches no case, so DeleteNonExistingLine keeps its
            // previous value.
            switch (optionChosen.Id ?? "")
            {
                case "Delete":
                    objectToValidate.DeleteNonExistingLine = true;
                    break;
                case "DontDelete":
                    objectToValidate.DeleteNonExistingLine = false;
                    break;
            
            }
        }
    }


}
