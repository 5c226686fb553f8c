/*
 * Reads optional customisation tables (customer stock codes, SOP customisation settings and
 * per-line customer stock codes) and applies them to a sales order line DTO.
 * PopulateCustomisedData finds the CustomerCode that matches the line's code and the order's
 * customer, then fills a missing unit price and a blank description from it. Each lookup first
 * checks that its table exists by reading the first row and catching InvalidObjectException. The
 * answer is cached per DAO instance, so a table created later is only seen by a new instance.
 */
using Prilelia.Sage200.Finance.Server.Types.SalesOrder.Detail;
using Sage.Accounting.SalesLedger;
using Sage.Accounting.SOP;
using Sage.Accounting.Stock;
using Sage.ObjectStore;

namespace Prilelia.Sage200.Finance.Server.SOP.Customisation
{
    public class SOPStandardCustomisationDAO
    {
        #region Field

        /// <summary>
        /// Each flag stays null until its first check, then holds the cached existence result for
        /// this instance.
        /// </summary>
        private bool? _isCustomisedTableExists;
        private bool? _isSettingTableExists;
        private bool? _isSOPLineCustStkTableExists;

        #endregion

        #region Method

        /// <summary>
        /// Returns the matched stock item paired with its customer code, or (null, null) when no
        /// code matches; the stock item can still be null when a code does match.
        /// </summary>
        public virtual (StockItem, CustomerCode) GetCustomerCode(SalesOrderItemDTO copyFrom)
        {
            // The order DTO's SageObject must be a SOPOrderReturn, or this cast throws.
            var code = GetCustomerCode(copyFrom.Code, ((SOPOrderReturn)copyFrom.OrderDTO.SageObject).Customer);
            return code == null ? (null, null) : (code.StockItem, code);
        }

        /// <summary>
        /// Returns null, leaving the DTO unchanged, when no customer code matches or the match has
        /// no stock item.
        /// </summary>
        public virtual StockItem PopulateCustomisedData(SalesOrderItemDTO copyFrom)
        {
            var customerCode = GetCustomerCode(copyFrom.Code, ((SOPOrderReturn)copyFrom.OrderDTO.SageObject).Customer);

            var sageObj = customerCode?.StockItem;

            if (customerCode == null || sageObj == null)
            {
                return null;
            }

            // The matched code is stored in PluginSageObjects, and the list is created first if it
            // is missing.
            if (copyFrom.PluginSageObjects == null)
            {
                copyFrom.PluginSageObjects = new System.Collections.Generic.List<object>();
            }
            // collect for clean memory
            copyFrom.PluginSageObjects.Add(customerCode);

            // Only a missing unit price is filled. For example, with UnitPrice null,
            // OverrideSOPrice true and Price 12.5 it becomes 12.5; with Price 0 it stays null.
            if (!copyFrom.UnitPrice.HasValue && customerCode.OverrideSOPrice && customerCode.Price != 0)
            {
                copyFrom.UnitPrice = customerCode.Price;
            }

            var setting = GetSetting();
            // The customer description replaces only a blank description, and only when a settings
            // row exists and turns this on.
            if (setting != null && string.IsNullOrWhiteSpace(copyFrom.ItemDescription) && setting.UseCustomerDescription)
            {
                copyFrom.ItemDescription = customerCode.Description;
            }

            return customerCode.StockItem;
        }

        /// <summary>
        /// Returns null without querying when the table is absent; otherwise the row must match
        /// both the stock code and the customer.
        /// </summary>
        public virtual CustomerCode GetCustomerCode(string code, Customer customer)
        {
            if (!IsCustomerCodesTableExists())
            {
                return null;
            }

            var codes = new CustomerCodes();
            codes.Query.Filters.Add(new Filter("CustomerStockCode", code));
            codes.Query.Filters.Add(new Filter("CustomerDbKey", customer));
            return codes.First;
        }

        public virtual bool IsCustomerCodesTableExists()
        {
            try
            {
                // A cached answer skips the database read.
                if (_isCustomisedTableExists.HasValue)
                {
                    return _isCustomisedTableExists.Value;
                }

                // ReSharper disable once UnusedVariable
                var first = new CustomerCodes().First;
                // Reaching this point means the read did not throw, so the table counts as
                // existing even when it is empty.
                _isCustomisedTableExists = true;
                return _isCustomisedTableExists.Value;
            }
            catch (InvalidObjectException)
            {
                // Only InvalidObjectException counts as a missing table; any other exception
                // propagates and leaves the cache unset, so the next call checks again.
                _isCustomisedTableExists = false;
                return _isCustomisedTableExists.Value;
            }
        }

        public virtual SOPCustomisationSetting GetSetting()
        {
            if (!IsSettingTableExists())
            {
                return null;
            }

            // The first settings row is the only one used.
            return new SOPCustomisationSettings().First;
        }

        /// <summary>
        /// Uses the same check-and-cache pattern as IsCustomerCodesTableExists, against the
        /// settings table.
        /// </summary>
        public virtual bool IsSettingTableExists()
        {
            try
            {
                if (_isSettingTableExists.HasValue)
                {
                    return _isSettingTableExists.Value;
                }

                // ReSharper disable once UnusedVariable
                var first = new SOPCustomisationSettings().First;
                _isSettingTableExists = true;
                return _isSettingTableExists.Value;
            }
            catch (InvalidObjectException)
            {
                _isSettingTableExists = false;
                return _isSettingTableExists.Value;
            }
        }

        /// <summary>
        /// Uses the same check-and-cache pattern, against the per-line customer stock code table.
        /// </summary>
        public virtual bool IsSOPLineCustStkTableExists()
        {
            try
            {
                if (_isSOPLineCustStkTableExists.HasValue)
                {
                    return _isSOPLineCustStkTableExists.Value;
                }

                // ReSharper disable once NotAccessedVariable
                var first = new SOPLineCustStkCodes().First;
                _isSOPLineCustStkTableExists = true;
                return _isSOPLineCustStkTableExists.Value;
            }
            catch (InvalidObjectException)
            {
                _isSOPLineCustStkTableExists = false;
                return _isSOPLineCustStkTableExists.Value;
            }
        }

        #endregion
    }
}
