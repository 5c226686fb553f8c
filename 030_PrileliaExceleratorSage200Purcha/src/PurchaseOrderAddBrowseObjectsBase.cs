/*
 * Attaches browse lookups to spreadsheet metadata fields for purchase orders. The constructor
 * requires project code, project item and supplier browses and throws if any of them is null.
 * AddBrowseObjects first lets the base attach its own browses, then finds specific header and line
 * fields by property expression and sets each field's BrowseObjectFunc, a delegate that produces
 * the browse on demand. The document number browse is left to subclasses through
 * CreateOrderBrowse.
 */
using System;
using System.Collections.Generic;
using Prilelia.Excelerator.Sage200.PurchaseOrder.Browses;
using Prilelia.Excelerator.Sage200.Browses.Order;
using Prilelia.Excelerator.Sage200.Browses;
using System.Linq.Expressions;
using Prilelia.Excelerator.Types.MetaData;
using Prilelia.Excelerator.Types.Exceptions;
using Prilelia.Excelerator.Types.Interfaces;
using Prilelia.Sage200.Finance.Server.Types.PurchaseOrder.Detail;
using Prilelia.Sage200.Finance.Server.Types.PurchaseOrder.Header;
using Prilelia.Sage200.Finance.Server.Types.OrderProcessing.Header;
using Prilelia.Sage200.Finance.Server.Types.OrderProcessing.Detail;
using Prilelia.Sage200.Finance.Server.Types;
using System.Diagnostics.Contracts;

namespace Prilelia.Excelerator.Sage200.PurchaseOrder
{
    public abstract class PurchaseOrderAddBrowseObjectsBase<TItem, TDetail>: OrderAddBrowseObject<TItem, TDetail> where TItem:PurchaseOrderDTOBase where TDetail:PurchaseOrderDetailDTO
    {
        private readonly OrderProjectCodesBrowse<TDetail ,TItem> _projectCodesBrowse;
        private readonly OrderProjectItemsBrowse<TDetail> _projectItemsBrowse;
        private readonly POSuppliersBrowse<TItem> _suppliersBrowse;


        protected PurchaseOrderAddBrowseObjectsBase(IPurchaseOrderAddBrowseObjectsBaseParams<TItem, TDetail> objectsParams) : base(objectsParams)
        {
            _projectCodesBrowse = objectsParams.ProjectCodesBrowse ?? throw new ArgumentNullException(nameof(objectsParams.ProjectCodesBrowse));
            _projectItemsBrowse = objectsParams.ProjectItemsBrowse ?? throw new ArgumentNullException(nameof(objectsParams.ProjectItemsBrowse));
            _suppliersBrowse = objectsParams.SuppliersBrowse ?? throw new ArgumentNullException(nameof(objectsParams.SuppliersBrowse));
        }


        public override void AddBrowseObjects(List<ExcelMetaDataField> exMetaDataList)
        {
            // The base runs first, so the assignments below replace any browse it set on the same
            // fields.
            base.AddBrowseObjects(exMetaDataList);
            // CreateOrderBrowse is stored as a delegate, so the subclass is asked for its browse
            // each time the field needs one, not here.
            FindItem<TItem>(s => s.DocumentNo, exMetaDataList).BrowseObjectFunc = CreateOrderBrowse;
            // Account, account name and short name all share the same supplier browse instance.
            FindItem<TItem>(x => x.Account, exMetaDataList).BrowseObjectFunc =
                () => _suppliersBrowse;
            FindItem<TItem>(x => x.AccountName, exMetaDataList).BrowseObjectFunc =
                () => _suppliersBrowse;
            FindItem<TItem>(x => x.ShortName, exMetaDataList).BrowseObjectFunc =
                () => _suppliersBrowse;
            FindItem<TItem>(x => x.RequestDeliveryDate, exMetaDataList).BrowseObjectFunc = () => DateBrowse;
            // Line-level fields are found through the nested ProjectAccountingDTO path on the
            // detail type.
            FindItem<TDetail>(x => x.ProjectAccountingDTO.ProjectCode, exMetaDataList).BrowseObjectFunc =
                () => _projectCodesBrowse;
            FindItem<TDetail>(x => x.ProjectAccountingDTO.ProjectItem, exMetaDataList).BrowseObjectFunc =
                () => _projectItemsBrowse;
        }

        protected abstract IBrowse CreateOrderBrowse();
    }
}
