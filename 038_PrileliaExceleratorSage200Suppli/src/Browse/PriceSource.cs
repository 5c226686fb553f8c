using System;
using System.Collections.Generic;
using Prilelia.DTO.Base;
using Prilelia.Excelerator.Sage200.Browses;
using Prilelia.Excelerator.Types.Browse;
using Prilelia.Sage200.Finance.Types.PriceList;

namespace Prilelia.Excelerator.Sage200.SupplierPriceList.Browse
{
    /// <summary>
    /// Lists the price sources the price list server offers; the name, which the server reads back
    /// on save, goes into the sheet.
    /// </summary>
    public class PriceSource : CodeAndNameItemsBrowseNew
    {
        private readonly ISupplierPriceListAPI _supplierPriceListAPI;

        public PriceSource(ISupplierPriceListAPI supplierPriceListAPI, IBrowseExceleratorBaseParams browseExceleratorBaseParams)
            : base(browseExceleratorBaseParams)
        {
            _supplierPriceListAPI = supplierPriceListAPI ?? throw new ArgumentNullException(nameof(supplierPriceListAPI));
        }

        protected override string FormCaption => "Price Source";

        protected override bool ShowCode => false;

        protected override bool CopyNameToSheet => true;

        protected override IList<CodeAndNameDTO> GetData() => _supplierPriceListAPI.GetPriceSource();
    }
}
