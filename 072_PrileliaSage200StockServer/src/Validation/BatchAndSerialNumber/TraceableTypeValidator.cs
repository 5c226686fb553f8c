/*
 * Sets a stock item's traceable type from the request text and checks it against the product
 * group. When the text is blank, a new item takes the group's type, and the request receives the
 * item's type converted by StockSDAO.ConvertTraceableToDTO. Supplied text goes through
 * SetTraceableType. If Sage raises certain errors during that call, they can be turned into
 * allowable warnings and the assignment retried once. Afterwards the item and group must agree on
 * whether they are traceable, and a serial item's group must not use multiple units.
 */
using Prilelia.API.Common.Validation;
using Prilelia.Sage200.Finance.Server.Stock;
using Prilelia.Sage200.Finance.Server.Types;
using Prilelia.Sage200.Server.Types;
using Prilelia.Sage200.Types;
using Sage.Accounting.Exceptions;
using Sage.Accounting.Stock;
using System;
using System.Linq.Expressions;

namespace Prilelia.Sage200.Stock.Server.Validation.BatchAndSerialNumber
{
    public class TraceableTypeValidator : StockBaseValidator
    {
        public TraceableTypeValidator(
            IValidatorServiceAggregate validatorServiceAggregate,
            StockServerDAO stockServerDAO,
            IStockSystemValuesProvider stockSystemValuesProvider)
            : base(validatorServiceAggregate, stockServerDAO, stockSystemValuesProvider)
        {

        }
        protected override bool InternalValidate(StockDto objectToValidate)
        {
            var stockItem = (StockItem)objectToValidate.SageObject;
            var pg = stockItem.ProductGroup;

            if (String.IsNullOrWhiteSpace(objectToValidate.TraceableType))
            {
                // When the text is blank, an existing item keeps its current type.
                if (stockItem.IsNew)
                    stockItem.TraceableType = pg.TraceableType;

                objectToValidate.TraceableType = StockSDAO.ConvertTraceableToDTO(stockItem.TraceableType);
            }
            else
            {
                // ignore is true only when an error was registered as an allowable warning. The
                // second call repeats the assignment and discards its own ignore flag, so there
                // are at most two attempts.
                var (res, ignore) = SetTraceableType(stockItem, objectToValidate);

                if (ignore)
                    (res, _) = SetTraceableType(stockItem, objectToValidate);

                // res is false for unparseable text, a refused warning, or a failed retry.
                if (!res)
                    return false;
            }

            // Example: the item is Batch but the group is None, which gives
            // ProductGroupIsNotTraceable with the request text.
            if (stockItem.TraceableType != TraceableTypeEnum.EnumTraceableTypeNone && pg.TraceableType == TraceableTypeEnum.EnumTraceableTypeNone)
            {
                AddMessage("ProductGroupIsNotTraceable", objectToValidate.TraceableType);
                return false;
            }

            if (stockItem.TraceableType == TraceableTypeEnum.EnumTraceableTypeNone && pg.TraceableType != TraceableTypeEnum.EnumTraceableTypeNone)
            {
                AddMessage("ProductGroupIsTraceable");
                return false;
            }

            // Any one of the group's four multi-unit buy/sell flags blocks serial tracking. The
            // message names the group code.
            if (stockItem.TraceableType == TraceableTypeEnum.EnumTraceableTypeSerial &&
                (pg.BuyPricesUseMultUnits ||
                pg.SellQuantsUseMultUnits ||
                pg.BuyQuantsUseMultUnits ||
                pg.SellPricesUseMultUnits))
            {
                AddMessage("CannotUseSerialNumbersWithMultiUnits", pg.Code);
                return false;
            }

            return true;
        }

        /// <summary>
        /// result is true only when the text parsed and the assignment completed. ignoreWarning is
        /// true only after an exception has been registered as allowable, and in that case result
        /// is false until the caller retries.
        /// </summary>
        private (bool result , bool ignoreWarning) SetTraceableType(StockItem stockItem, StockDto stockDTO)
        {
            try
            {
                // The text gets the enum prefix before parsing, so "Batch " becomes
                // EnumTraceableTypeBatch. Only trailing spaces are trimmed. The parse is
                // case-sensitive, so "batch" fails.
                if (!Enum.TryParse($"EnumTraceableType{stockDTO.TraceableType.TrimEnd()}", out TraceableTypeEnum newTraceableType))
                {
                    AddMessage("InvalidTraceableType", stockDTO.TraceableType);
                    return (false, false);
                }

                if (newTraceableType != stockItem.TraceableType)
                {
                    // Reading and assigning stockItem.TraceableType are the only Sage calls in the
                    // try, so the exceptions caught below come from here.
                    stockItem.TraceableType = newTraceableType;
                    stockDTO.IsDirty = true;
                }
            }
            catch (Ex20610Exception modifyException)
            {
                // If IgnoreWarning does not accept the ChangeTraceableType key, the call fails
                // without a retry.
                if (!IgnoreWarning(stockDTO, "ChangeTraceableType"))
                    return (false, false);

                Sage.Accounting.Application.AllowableWarnings.Add(stockItem, modifyException.GetType());
                return (false, true);
            }
            catch (SageAccountingException sageException)
            {
                // Each of the two numbered Sage errors maps to its own warning key and goes
                // through the same accept-then-retry path.
                if (sageException.Number == 21770)
                {
                    if (!IgnoreWarning(stockDTO, "StockConfiguredTraceable"))
                        return (false, false);

                    Sage.Accounting.Application.AllowableWarnings.Add(stockItem, sageException.GetType());
                    return (false, true);
                }

                if (sageException.Number == 21771)
                {
                    if (!IgnoreWarning(stockDTO, "StockConfiguredNotTraceable"))
                        return (false, false);

                    Sage.Accounting.Application.AllowableWarnings.Add(stockItem, sageException.GetType());
                    return (false, true);
                }

                // Other Sage errors are rethrown unchanged, with their original stack.
                throw;
            }
            return (true, false);
        }
    }
}
