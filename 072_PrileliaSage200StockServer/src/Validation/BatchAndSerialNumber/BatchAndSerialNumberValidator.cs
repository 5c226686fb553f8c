/*
 * For stock items whose product group marks items as traceable, copies the optional traceability
 * settings from the DTO onto the Sage stock item, and marks the DTO dirty only when a value
 * actually changes. A null DTO value leaves the matching item field as it is. The goods-received
 * recording flag goes through a helper that treats one Sage exception as a warning the caller may
 * choose to ignore. A failure there does not stop the copy: the count-sheet flag is still applied
 * afterwards, and the method's result depends only on that helper.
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
    /// Validator for TraceableNumber Fields
    /// </summary>
    public class BatchAndSerialNumberValidator : StockBaseValidator
        {
        /// <summary>
        /// Constructor for the validator
        /// </summary>
        /// <param name="validatorServiceAggregate"></param>
        /// <param name="stockServerDAO"></param>
        /// <param name="stockSystemValuesProvider"></param>
        public BatchAndSerialNumberValidator(IValidatorServiceAggregate validatorServiceAggregate,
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
            bool result = true;
            StockItem stockItem = (StockItem)objectToValidate.SageObject;

            // Items in non-traceable product groups pass without any change, so any traceability
            // settings in the DTO are dropped for them.
            if (!stockItem.ProductGroup.ItemsAreTraceable)
                return true;

            if (objectToValidate.UsesAlternativeRef.HasValue)
                {
                if (stockItem.UsesAlternativeRef != objectToValidate.UsesAlternativeRef.Value)
                    {
                    stockItem.UsesAlternativeRef = objectToValidate.UsesAlternativeRef.Value;
                    objectToValidate.IsDirty = true;
                    }
                }
            if (objectToValidate.UsesSellByDates.HasValue)
                {
                if (objectToValidate.UsesSellByDates.Value != stockItem.UsesSellByDate)
                    {
                    stockItem.UsesSellByDate = objectToValidate.UsesSellByDates.Value;
                    objectToValidate.IsDirty = true;
                    }
                }
            // A false result is stored and the method carries on, so IncludeNosOnCountSheets below
            // is still copied even when this step fails.
            if (!ValidateRecordNosOnGoodsReceived(stockItem, objectToValidate))
                {
                result = false;
                }
            if (objectToValidate.IncludeNosOnCountSheets.HasValue)
                {
                if (objectToValidate.IncludeNosOnCountSheets.Value != stockItem.IncludeNosOnCountSheets)
                    {
                    stockItem.IncludeNosOnCountSheets = objectToValidate.IncludeNosOnCountSheets.Value;
                    objectToValidate.IsDirty = true;
                    }
                }

            return result;
            }

        /// <summary>
        /// ValidateRecordNosOnGoodsReceived()
        /// </summary>
        /// <param name="stockItem"></param>
        /// <param name="copyFrom"></param>
        /// <returns></returns>
        private bool ValidateRecordNosOnGoodsReceived(StockItem stockItem, StockDto copyFrom)
            {
            // Comparing the bool with the bool? is true only when a value is supplied and differs.
            // An unchanged or missing flag therefore never calls the setter and never raises the
            // Sage exception.
            if (copyFrom.BatchSerialRecorded.HasValue && stockItem.RecordNosOnGoodsReceived != copyFrom.BatchSerialRecorded)
                {
                try
                    {
                    stockItem.RecordNosOnGoodsReceived = (bool)copyFrom.BatchSerialRecorded;
                    copyFrom.IsDirty = true;
                    }
                catch (Ex20750Exception ex)
                    {
                    // The "Generic" key is passed with the exception message as its argument. If
                    // IgnoreWarning returns false, the item keeps its old flag and the whole
                    // validation reports failure.
                    if (!IgnoreWarning(copyFrom, "Generic", new[] { ex.Message }))
                        return false;
                    // The exception type is registered against this stock item, and then the same
                    // assignment is repeated. That retry is outside any try block, so a second
                    // Ex20750Exception goes up to the caller.
                    AllowableWarnings.Add(stockItem, ex.GetType());
                    stockItem.RecordNosOnGoodsReceived = (bool)copyFrom.BatchSerialRecorded;
                    copyFrom.IsDirty = true;
                    }
                }
            return true;
            }
        }
    }
