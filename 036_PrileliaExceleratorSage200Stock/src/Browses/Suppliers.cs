/*
 * Single-selection supplier browse. GetData loads suppliers from the stock API. CopyResults writes
 * the chosen account reference to the current column and the short name to the matching column
 * derived from the current property name.
 */
using System;
using System.Collections.Generic;

using Prilelia.Excelerator.Sage200.Browses;
using Prilelia.Excelerator.Sage200.Types.Browse;
using Prilelia.Sage200.Finance.Server.Types;
using Prilelia.Sage200.Finance.Types;

namespace Prilelia.Excelerator.Sage200.Stock.Browses;

public class Suppliers : TraderAccountsBrowseBaseNew<SupplierBrowseDTO>
{
    private readonly IStockAPI _stockAPI;

    public Suppliers(IStockAPI stockAPI, IBrowseServiceBaseParams browseServiceBaseParams) : base(browseServiceBaseParams)
    {
        _stockAPI = stockAPI ?? throw new ArgumentNullException(nameof(stockAPI));
    }

    protected override void CopyResults(int useIndex, SupplierBrowseDTO resultSet)
    {
        string lResultPropertyName = CurrentRange.PropertyName.FullName();
        // Example: a property ending in AccountReference maps to the same name ending in
        // ShortName. Without AccountReference in the name, both writes target the same property.
        string lDfPropertyName = lResultPropertyName.Replace("AccountReference", "ShortName");
        SpreadsheetIOAPI.PutValue(useIndex, lResultPropertyName, resultSet.AccountReference);
        SpreadsheetIOAPI.PutValue(useIndex, lDfPropertyName, resultSet.ShortName);
    }

    protected override IList<SupplierBrowseDTO> GetData()
    {
        return _stockAPI.GetSuppliers();
    }
    
    protected override string FormCaption => "Suppliers";

    protected override void ConfigureBrowse()
    {
        base.ConfigureBrowse();
        // Multi-selection is turned off after the base setup, so it ends up false regardless of
        // the base value.
        IsMultiSelectionAllowed = false;
    }
}
