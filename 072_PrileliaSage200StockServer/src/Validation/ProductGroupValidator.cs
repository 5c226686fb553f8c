/*
 * Validates the product group carried by a stock DTO and applies it to the DTO's Sage stock item.
 * InternalValidate rejects new items that have no code and registers an allowable warning. It then
 * calls SetProductGroup, which looks up the group through the DAO with the cache manager and
 * assigns it in a retry loop. Listed Sage warnings raised by that assignment are either made
 * allowable silently or, if they need confirmation, allowed only when IgnoreWarning agrees.
 * Failures are reported through MessageParameters and AddMessage.
 */
using Prilelia.API.Types;
using Prilelia.Sage200.Finance.Server.Stock;
using Prilelia.Sage200.Finance.Server.Types;
using Prilelia.Sage200.Server.Types;
using Prilelia.Sage200.Server.Validation;
using Sage.Accounting;
using Sage.Accounting.Exceptions;
using System;
using System.Collections.Generic;
using System.Linq;

namespace Prilelia.Sage200.Stock.Server.Validation
{
    public class ProductGroupValidator : DTOWarningValidator<StockDto>
    {
        private IProductGroupSDAO _productGroupDAO;
        private Prilelia.DTO.Base.Interfaces.ICacheManager _cacheManager;

        public ProductGroupValidator(IValidatorServiceAggregate validatorServiceAggregate, Prilelia.DTO.Base.Interfaces.ICacheManager cacheManager, IProductGroupSDAO productGroupDAO) :
            base(validatorServiceAggregate)
        {
            Ensure.IsNotNull("productGroupDAO", productGroupDAO, null);
            if (cacheManager == null)
            {
                throw new ArgumentNullException("cacheManager");
            }
            _cacheManager = cacheManager;
            _productGroupDAO = productGroupDAO;
        }

        protected override bool InternalValidate(StockDto stockDTO)
        {
            // Resetting the parameters here keeps values from a previous validation out of this
            // call's messages.
            MessageParameters = new List<string>();
            try
            {
                // SageObject must hold a Sage StockItem for this cast to succeed.
                var stock = (Sage.Accounting.Stock.StockItem)stockDTO.SageObject;

                // A blank or whitespace code fails only for new items. Existing items fall through
                // and keep their current group.
                if (string.IsNullOrWhiteSpace(stockDTO.ProductGroupCode) && stock.IsNew)
                {
                    // Add this error if the product group code is empty for new items.
                    AddMessage("StockValidator.ProductGroupException");
                    return false;
                }

                // Add allowable warning so that stock indices are not updated until we set the product group.
                Application.AllowableWarnings.Add(stock, typeof(Ex20721Exception));

                if (!SetProductGroup(stock, stockDTO))
                {
                    return false;
                }

                return true;
            }
            catch (SageAccountingException e)
            {
                // The Sage exception text becomes the only parameter of the "Generic" message.
                MessageParameters = e.Message.Yield().ToList();
                AddMessage("Generic");
                return false;
            }
        }

        private bool SetProductGroup(Sage.Accounting.Stock.StockItem stockItem, StockDto copyFrom)
        {
            // Nothing needs doing when no code is supplied or the item already has that group. For
            // example, item code "A" with DTO code "A" returns true without a lookup. A null
            // current code compares as an empty string.
            if (string.IsNullOrEmpty(copyFrom.ProductGroupCode) || (stockItem.ProductGroup.Code ?? "") == (copyFrom.ProductGroupCode ?? ""))
            {
                return true;
            }

            // A null result means the code matched no product group. The code itself is then
            // passed as the message parameter.
            var productGroup = _productGroupDAO.GetProductGroup(copyFrom.ProductGroupCode, _cacheManager);
            if (productGroup == null)
            {
                MessageParameters = copyFrom.ProductGroupCode.Yield().ToList();
                AddMessage("StockValidator.InvalidProductGroupException");
                return false;
            }

            var sageProductGroup = (Sage.Accounting.Stock.ProductGroup)productGroup;
            bool operationComplete = false;
            // The assignment is retried after each handled warning is registered as allowable. One
            // call can therefore pass through several warnings in turn. Exceptions not caught here
            // propagate to InternalValidate, which handles SageAccountingException.
            while (!operationComplete)
            {
                try
                {
                    stockItem.ProductGroup = sageProductGroup;
                    operationComplete = true;
                }
                catch (Ex20719Exception e)
                {
                    Application.AllowableWarnings.Add(stockItem, e.GetType());
                }
                catch (Ex20718Exception e)
                {
                    Application.AllowableWarnings.Add(stockItem, e.GetType());
                }
                catch (ProductGroupChangedException e)
                {
                    // The GUI asks the user something which the server can't, so we have to check for this warning.
                    // This checks if the warning has been ignored:
                    MessageParameters = e.Message.Yield().ToList();
                    // If the DTO has not marked this warning as ignored, the group change stops
                    // here. The item keeps its old group, and the warning text is the message
                    // parameter.
                    if (!IgnoreWarning(copyFrom, "Generic", new[] { e.Message }))
                    {
                        return false;
                    }
                    // The warning was accepted by the caller, so it is allowed and the assignment
                    // is tried again.
                    Application.AllowableWarnings.Add(stockItem, e.GetType());
                }
                catch (Ex20794Exception e)
                {
                    // This checks if the warning has been ignored:
                    MessageParameters = e.Message.Yield().ToList();
                    if (!IgnoreWarning(copyFrom, "Generic", new[] { e.Message }))
                    {
                        return false;
                    }
                    Application.AllowableWarnings.Add(stockItem, e.GetType());
                }
                catch (LandedCostsInfoWillBeLostException e)
                {
                    // Silently add this warning because this is a warning that would be displayed in the
                    // Sage GUI, but we don't warn the user with this warning.
                    Application.AllowableWarnings.Add(stockItem, e.GetType());
                }
            }
            // Reached only after an assignment attempt completes without throwing.
            return true;
        }
    }

}
