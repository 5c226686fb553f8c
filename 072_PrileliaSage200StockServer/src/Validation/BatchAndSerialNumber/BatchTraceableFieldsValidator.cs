/*
 * Applies the sale-from-single-batch setting to traceable stock items. A batch-traceable item
 * takes the DTO value when one is supplied and it differs, and the DTO is then marked dirty. For
 * any other traceable type, a supplied true adds an error message and fails, while false or null
 * passes with no change. Items that are not traceable always pass.
 */
using System.Linq.Expressions;
using Autofac;
using Prilelia.API.Common.Validation;
using Prilelia.Sage200.Finance.Server;
using Prilelia.Sage200.Finance.Server.Types;
using Prilelia.Sage200.Server;
using Prilelia.Sage200.Server.Types;
using static Sage.Accounting.Application;
using Sage.Accounting.Exceptions;
using Sage.Accounting.PersistentObjects;
using Sage.Accounting.Stock;

namespace Prilelia.Sage200.Stock.Server.Validation.BatchAndSerialNumber
    {
    /// <summary>
    /// Validator for BatchTraceableFieldsValidator Fields
    /// </summary>
    public class BatchTraceableFieldsValidator : StockBaseValidator
        {
        /// <summary>
        /// Constructor for the validator
        /// </summary>
        /// <param name="validatorServiceAggregate"></param>
        /// <param name="stockServerDAO"></param>
        /// <param name="stockSystemValuesProvider"></param>
        public BatchTraceableFieldsValidator(IValidatorServiceAggregate validatorServiceAggregate,
                                     StockServerDAO stockServerDAO,
                                     IStockSystemValuesProvider stockSystemValuesProvider) : base(validatorServiceAggregate, stockServerDAO, stockSystemValuesProvider)
            {

            }
        /// <summary>
        /// InternalValidate
        /// </summary>
        /// <param name="objectToValidate"></param>
        /// <returns></returns>
        protected override bool InternalValidate(StockDto objectToValidate)
            {
            StockItem stockItem = (StockItem)objectToValidate.SageObject;

            // This check reads the item's own IsItemTraceable flag rather than the product group
            // flag used by BatchAndSerialNumberValidator.
            if (!stockItem.IsItemTraceable)
                return true;

            // For example, a Batch item with SaleFromSingleBatch false and a DTO SingleBatch of
            // true ends with the item set to true and IsDirty set to true.
            if (stockItem.TraceableType == TraceableTypeEnum.Batch)
                {
                if (objectToValidate.SingleBatch.HasValue)
                    {
                    if (stockItem.SaleFromSingleBatch != objectToValidate.SingleBatch.Value)
                        {
                        stockItem.SaleFromSingleBatch = objectToValidate.SingleBatch.Value;
                        objectToValidate.IsDirty = true;
                        }
                    }
                }
            else
                {
                // For a non-batch traceable item, a supplied false is accepted and nothing is
                // written to the item. Only true is treated as an error.
                if (objectToValidate.SingleBatch.HasValue)
                    {
                    if (objectToValidate.SingleBatch.GetValueOrDefault())
                        {
                        // The message is added by key through the base class, and validation stops
                        // here with false.
                        AddMessage("CannotUseSaleFromSingleBatchUnlessBatchTraceable");
                        return false;
                        }
                    }
                }

            return true;
            }
        }
    }
