/*
 * Customer browse for sales orders that, on selection, fills order header cells from customer
 * fields. Account, ShortName and AccountName on TOrder map to the customer reference, short name
 * and name. The shared trader view mappings for the order type are added to these three.
 */
using Prilelia.DTO.Base;
using Prilelia.DTO.Base.MetaData;
using Prilelia.DTO.Base.Models;
using Prilelia.Excelerator.Sage200.Browses.Order;
using Prilelia.Excelerator.Types.Browse;
using Prilelia.Excelerator.Types.MetaData;
using Prilelia.Sage200.Finance.Server.Types.BrowseSchema;
using Prilelia.Sage200.Finance.Server.Types.SalesOrder.Header;
using System;
using System.Collections.Generic;
using System.Linq.Expressions;

namespace Prilelia.Excelerator.Sage200.Browses.SOP
{
    public class SOPCustomersBrowse<TOrder> : CustomersBrowse where TOrder : SalesOrderDTOBase
    {
        /// <summary>
        /// The same data function fills both data slots, and nameof on the generic type yields
        /// "SOPCustomersBrowse" without type arguments.
        /// </summary>
        public SOPCustomersBrowse(Func<BrowseGetDataArgs, List<object>> getDataFunc, Func<List<BrowseMetadata>> metadataFunc, IBrowseExceleratorBaseParams browseExceleratorBaseParams) : base(getDataFunc, metadataFunc, getDataFunc, browseExceleratorBaseParams, nameof(SOPCustomersBrowse<TOrder>))
        {
        }

        protected override Dictionary<string, string> RangesAndFieldsToPopulate
        {
            get
            {
                var result = new Dictionary<string, string>
                {
                    { ExUtils.GetFullPropertyName<TOrder>(x => x.Account), CustomerSchema.Reference },
                    { ExUtils.GetFullPropertyName<TOrder>(x => x.ShortName), CustomerSchema.ShortName },
                    { ExUtils.GetFullPropertyName<TOrder>(x => x.AccountName), CustomerSchema.Name }
                };

                // Dictionary.Add throws if a shared mapping repeats one of the three keys above.
                foreach (var map in new OrderRangeToFieldMappings().TradersViewMappings<TOrder>())
                    result.Add(map.Key, map.Value);

                return result;
            }
        }
    }
}
