/*
 * Holds browses used by purchase return and purchase order sheets. The return details browse lists
 * the lines of the given return. The two layout browses differ only in document type and caption.
 * The supplier browse maps supplier fields to header columns of the order type, and the discount
 * browse writes a chosen discount or surcharge name into a row typed by a sales order header.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Threading.Tasks;
using Prilelia.DTO.Base;
using Prilelia.DTO.Base.Models;
using Prilelia.Excelerator.Sage200.Browses;
using Prilelia.Excelerator.Sage200.Browses.BaseBrowses;
using Prilelia.Excelerator.Sage200.Browses.Order;
using Prilelia.Excelerator.Sage200.Types.Browse;
using Prilelia.Excelerator.Types.Browse;
using Prilelia.Excelerator.Types.MetaData;
using Prilelia.Sage200.Finance.Server.Types.BrowseSchema;
using Prilelia.Sage200.Finance.Server.Types.OrderProcessing.Header;
using Prilelia.Sage200.Finance.Server.Types.PurchaseOrder.Detail;
using Prilelia.Sage200.Finance.Server.Types.PurchaseOrder.Header;
using Prilelia.Sage200.Finance.Server.Types.SalesOrder.Header;
using Prilelia.Sage200.Finance.Types;
using Prilelia.Sage200.Finance.Types.PurchaseOrder;

namespace Prilelia.Excelerator.Sage200.PurchaseOrder.Browses
{
    public class PurchaseReturnDetailsBrowse : OrderDetailsBrowse<POReturnDetailDTO>
    {
        public PurchaseReturnDetailsBrowse(INewBrowseParams newBrowseParams, POReturnDTO order)
            : base(newBrowseParams, (OrderDTO)order)
        {
        }

        protected override bool DefaultMultiSelection
        {
            get { return true; }
        }

        protected override void InitialiseViewModel()
        {
            base.InitialiseViewModel();
            DeleteVM().AccountNamePrompt = "Supplier's Name";
            DeleteVM().DocumentNoPrompt = "Return No:";
            DeleteVM().AccountNoPrompt = "Supplier:";
        }

        protected override bool RemoveOnSelected
        {
            get { return true; }
        }

        protected override Func<BrowseGetDataArgs, Task<List<object>>> GetSourceData
        {
            get
            {
                // Detail lines come from the return passed to the constructor and are read on a
                // thread-pool task. The cast requires Order to be a POReturnDTO.
                return args => Task.Run(() => ((POReturnDTO)Order).POReturnDetailList.Cast<object>().ToList());
            }
        }
    }

    public class PODocumentLayoutBrowse : DocumentLayoutBaseBrowse
    {
        /// <summary>
        /// Passes the purchase order document type, with an empty string as the third base
        /// argument.
        /// </summary>
        public PODocumentLayoutBrowse(IBrowseServiceParams browseServiceParams)
            : base(browseServiceParams, DocumentTypeEnum.PurchaseOrder, "")
        {
        }

        protected override string FormCaption
        {
            get { return "Purchase Orders Layouts"; }
        }
    }

    public class PurchaseReturnsDocumentLayoutBrowse : DocumentLayoutBaseBrowse
    {
        public PurchaseReturnsDocumentLayoutBrowse(IBrowseServiceParams browseServiceParams)
            : base(browseServiceParams, DocumentTypeEnum.PurchaseReturn, "")
        {
        }

        protected override string FormCaption
        {
            get { return "Purchase Returns Layouts"; }
        }
    }

    public class POSuppliersBrowse<T> : SuppliersBrowse where T : PurchaseOrderDTOBase
    {
        public POSuppliersBrowse(IPLBrowseServiceParams plBrowseServiceParams, string settingsFileName)
            : base(plBrowseServiceParams.PLBrowseServices.SuppliersByFieldsAsObjects, plBrowseServiceParams.PLBrowseServices.GetSupplierMetadata, plBrowseServiceParams, settingsFileName)
        {
        }

        protected override Dictionary<string, string> RangesAndFieldsToPopulate
        {
            get
            {
                // Each key is the full property path of a header field on T, and each value is the
                // supplier schema column copied into it, such as Account from Reference.
                var ret = new Dictionary<string, string>
                {
                    { ExUtils.GetFullPropertyName<T>(x => x.Account), SupplierSchema.Reference },
                    { ExUtils.GetFullPropertyName<T>(x => x.ShortName), SupplierSchema.ShortName },
                    { ExUtils.GetFullPropertyName<T>(x => x.AccountName), SupplierSchema.Name }
                };

                // Trader view mappings are added after the three fixed ones. Dictionary.Add throws
                // if a mapping repeats a key already present.
                foreach (var item in new OrderRangeToFieldMappings().TradersViewMappings<T>())
                {
                    ret.Add(item.Key, item.Value);
                }

                return ret;
            }
        }

        protected override bool RemoveOnSelected
        {
            get { return false; }
        }
    }

    /// <summary>
    /// TOrder is constrained to SalesOrderDTOBase, so the column written takes its path from a
    /// sales order header type.
    /// </summary>
    public class DiscountSurchargeTypesBrowse<TOrder> : CodeAndNameItemsBrowseNew where TOrder : SalesOrderDTOBase
    {
        private readonly IPurchaseOrderAPI _orderAPI;

        public DiscountSurchargeTypesBrowse(IPurchaseOrderAPI orderAPI, IBrowseExceleratorBaseParams browseExceleratorBaseParams)
            : base(browseExceleratorBaseParams)
        {
            // A null API is rejected at construction, so GetData cannot run without one.
            _orderAPI = orderAPI ?? throw new ArgumentNullException(nameof(orderAPI));
        }

        protected override string FormCaption
        {
            get { return "Discount or Surcharge"; }
        }

        protected override void CopyResults(int useIndex, CodeAndNameDTO resultSet)
        {
            // Writes the chosen entry's Name, not its Code, into the discount/surcharge column of
            // row useIndex.
            SpreadsheetIOAPI.PutValue<TOrder>(useIndex, x => x.OrderDiscountSurchargeType, resultSet.Name);
        }

        protected override IList<CodeAndNameDTO> GetData()
        {
            // The list comes straight from the purchase order API on each call.
            return _orderAPI.GetDiscountAndSurcharge();
        }
    }
}
