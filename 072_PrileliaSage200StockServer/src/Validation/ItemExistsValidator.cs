/*
 * Resolves the DTO's code to a Sage stock item, either loading an existing one or creating a new
 * one. It checks the user's add or amend permission and stores the item in SageObject, with IsNew
 * set to match.
 */
using Prilelia.DTO.Base;
using Prilelia.Sage200.Finance.Server.Types;
using Prilelia.Sage200.Server.Types;
using Prilelia.Sage200.Server.Validation;
using Sage.Accounting.Stock;

namespace Prilelia.Sage200.Stock.Server.Validation
{
    public class ItemExistsValidator : StockBaseValidator
    {
        /// <summary>
        /// The other validators shown read SageObject as a stock item, and this validator is the
        /// one that assigns it.
        /// </summary>
        public override bool IsCritical { get; } = true;

        public ItemExistsValidator(IValidatorServiceAggregate validatorServiceAggregate, StockServerDAO stockServerDAO, IStockSystemValuesProvider stockSystemValuesProvider)
            : base(validatorServiceAggregate, stockServerDAO, stockSystemValuesProvider)
        {
        }

        protected override bool InternalValidate(StockDto itemDTO)
        {
            //Is Code blank?
            if (string.IsNullOrWhiteSpace(itemDTO.Code))
            {
                AddMessage("StockValidator.BlankCodeException");
                return false;
            }

            // assume not new
            itemDTO.IsNew = false;

            //Does the stock item already exist?
            var stockItem = (StockItem)_stockServerDAO.GetSageObjectForCode(itemDTO.Code);

            // IsNew was cleared first, so a reused DTO does not keep a stale true; it becomes true
            // only on this path.
            if (stockItem == null)
            {
                // Permission failures throw Sage200AccessException instead of adding a message,
                // which stops validation outright.
                if (!ModuleAccessCheck.CanAdd())
                {
                    throw new Sage200AccessException("You cannot create new stock items.");
                }

                stockItem = new StockItem();
                stockItem.Code = itemDTO.Code;

                itemDTO.IsNew = true;
            }
            else if (!ModuleAccessCheck.CanAmend())
            {
                throw new Sage200AccessException("You cannot amend stock items.");
            }

            itemDTO.SageObject = stockItem;

            return true;
        }
    }
}
