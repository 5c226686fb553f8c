using System;
using System.Collections.Generic;
using System.Linq;
using System.Linq.Expressions;
using Prilelia.Excelerator.Types.Interfaces;
using Prilelia.Excelerator.Types.MetaData;
using Prilelia.Sage200.Finance.Server.Types.OrderProcessing.Detail;
using Prilelia.Sage200.Finance.Server.Types.OrderProcessing.Header;

namespace Prilelia.Excelerator.Sage200.Browses.Order
{
    /// <summary>
    /// Attaches the lookups shared by sales and purchase orders to the order's header and line
    /// fields; the order modules add their own on top. A field that is not in the layout is left
    /// alone.
    /// </summary>
    public abstract class OrderAddBrowseObject<THeader, TDetail> : S200AddBrowseObjectsBase
        where THeader : OrderDTO where TDetail : OrderStandardItemDTO
    {
        private readonly IOrderAddBrowseObjectParams<THeader, TDetail> _objectsParams;

        protected OrderAddBrowseObject(IOrderAddBrowseObjectParams<THeader, TDetail> objectsParams) : base(objectsParams)
        {
            _objectsParams = objectsParams;
        }

        public override void AddBrowseObjects(List<ExcelMetaDataField> exMetaDataList)
        {
            var p = _objectsParams;
            Attach<THeader>(x => x.TaxCode, exMetaDataList, () => p.TaxCodesHeaderBrowse);
            Attach<THeader>(x => x.CountryCode, exMetaDataList, () => p.CountryCodesBrowse);
            Attach<THeader>(x => x.DocumentDate, exMetaDataList, () => DateBrowse);
            Attach<TDetail>(x => x.Code, exMetaDataList, () => p.NewStockBrowse);
            Attach<TDetail>(x => x.TaxCode, exMetaDataList, () => p.TaxCodesBrowse);
            Attach<TDetail>(x => x.Warehouse, exMetaDataList, () => p.WarehousesBrowse);
            Attach<TDetail>(x => x.Unit, exMetaDataList, () => p.SellingUnitsBrowse);
            Attach<TDetail>(x => x.ConfirmationRequired, exMetaDataList, () => p.ConfirmationsBrowse);
            Attach<TDetail>(x => x.NominalAccountDTO.AccountReference, exMetaDataList, () => p.NominalAccountsBrowse);
            Attach<TDetail>(x => x.NominalAccountDTO.CostCentre, exMetaDataList, () => p.CostCentres);
            Attach<TDetail>(x => x.NominalAccountDTO.Department, exMetaDataList, () => p.DepartmentsBrowse);

            // Each analysis code range (header or line) opens the list of its own code number.
            if (p.OrderAnalysisCodesBrowse != null)
            {
                var prefixes = new[]
                {
                    ExUtils.GetFullPropertyName<THeader>(x => x.AnalysisCodesDTO) + ".",
                    ExUtils.GetFullPropertyName<TDetail>(x => x.AnalysisCodesDTO) + "."
                };
                foreach (var field in exMetaDataList.Where(f => prefixes.Any(pre => (f.PropertyName.FullName() ?? "").StartsWith(pre))))
                {
                    field.ExcelData.BrowseObjectFunc = () => p.OrderAnalysisCodesBrowse;
                }
            }
        }

        /// <summary>
        /// Gives the field the browse when the layout holds it.
        /// </summary>
        protected void Attach<T>(Expression<Func<T, object>> expression, List<ExcelMetaDataField> exMetaDataList, Func<IBrowse> browse)
        {
            if (ItemExists(expression, exMetaDataList))
            {
                FindItem(expression, exMetaDataList).BrowseObjectFunc = browse;
            }
        }
    }
}
