/*
 * Offers the landed cost types from the purchase order API as a code-and-name list and writes the
 * chosen type onto a purchase order detail row.
 */
using Prilelia.DTO.Base;
using Prilelia.Excelerator.Sage200.Browses;
using Prilelia.Excelerator.Types.Browse;
using Prilelia.Sage200.Finance.Server.Types.PurchaseOrder.Detail;
using Prilelia.Sage200.Finance.Types.PurchaseOrder;
using System;
using System.Collections.Generic;

namespace Prilelia.Excelerator.Sage200.PurchaseOrder.Browses
{
    public class LandedCost : CodeAndNameItemsBrowseNew
    {
#region Constructor
        
        public LandedCost(IPurchaseOrderAPI orderAPI, IBrowseExceleratorBaseParams browseExceleratorBaseParams)
        : base(browseExceleratorBaseParams)
        {
            if (orderAPI == null) throw new ArgumentNullException("orderAPI");

            _orderAPI = orderAPI;
        }

        /// <summary>
        /// Set once in the constructor, which rejects null, and used only by GetData.
        /// </summary>
        private readonly IPurchaseOrderAPI _orderAPI;
#endregion

        protected override string FormCaption
        {
            get { return "Landed Cost Types"; }
        }

        /// <summary>
        /// Only the Name of the chosen entry is written, into LandedCostType; its code is not
        /// stored on the row.
        /// </summary>
        protected override void CopyResults(int useIndex, CodeAndNameDTO resultSet)
        {
            SpreadsheetIOAPI.PutValue<PurchaseOrderDetailDTO>(useIndex, x => x.LandedCostType, resultSet.Name);
        }

        protected override IList<CodeAndNameDTO> GetData()
		{
            return _orderAPI.GetLandedCostTypes()();
		}

    }
}
