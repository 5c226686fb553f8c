/*
 * Lists the detail lines of one purchase order so the user can pick them, taking the lines from
 * the order object given to the constructor. It adds the receipt/return quantity as a default
 * column, drops the multiple delivery dates field from the available fields, and sets
 * supplier-oriented prompts on the view model.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Threading.Tasks;
using Prilelia.DTO.Base.MetaData;
using Prilelia.DTO.Base.Models;
using Prilelia.Excelerator.Sage200.Browses.Order;
using Prilelia.Excelerator.Types.Browse;
using Prilelia.Sage200.Finance.Server.Types.OrderProcessing.Header;
using Prilelia.Sage200.Finance.Server.Types.PurchaseOrder.Detail;
using Prilelia.Sage200.Finance.Server.Types.PurchaseOrder.Header;

namespace Prilelia.Excelerator.Sage200.PurchaseOrder.Browses
{
    public class PurchaseOrderDetailsBrowse : OrderDetailsBrowse<PurchaseOrderDetailDTO>
    {
        public PurchaseOrderDetailsBrowse(INewBrowseParams newBrowseParams, PurchaseOrderDTO order)
            : base(newBrowseParams, (OrderDTO)order)
        {
        }

        protected override IDictionary<string, int> SetDefaultFields(IEnumerable<BrowseMetadata> allFields)
        {
            IDictionary<string, int> ret = base.SetDefaultFields(allFields);
            // The field is appended after the base defaults: if the base returns four fields, it
            // gets position 5. Add throws if the base already includes this key.
            ret.Add("ReceiptReturnQuantity", ret.Count + 1);
            return ret;
        }

        protected override bool DefaultMultiSelection
        {
            get { return true; }
        }

        protected override Task<List<BrowseMetadata>> InternalGetAvailableFields(BrowseServiceArgs serviceArgs)
        {
            return base.InternalGetAvailableFields(serviceArgs).ContinueWith(task =>
            {
                var ret = task.Result;
                // FindIndex returns -1 when the field is absent, and RemoveAt(-1) then throws, so
                // the base list must contain this field.
                ret.RemoveAt(ret.FindIndex(x => x.Name == "MultipleDeliveryDates"));
                return ret;
            });
        }

        protected override void InitialiseViewModel()
        {
            base.InitialiseViewModel();
            DeleteVM().AccountNamePrompt = "Supplier's Name";
            DeleteVM().DocumentNoPrompt = "Purchase Order No:";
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
                // Runs on a thread-pool task and returns the order's detail lines as objects. The
                // cast requires Order to be a PurchaseOrderDTO.
                return args => Task.Run(() => ((PurchaseOrderDTO)Order).PurchaseOrderDetailList.Cast<object>().ToList());
            }
        }
    }
}
