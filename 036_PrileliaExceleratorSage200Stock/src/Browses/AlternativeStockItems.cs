/*
 * Offers a single-selection browse of stock items as alternatives. GetData asks the stock API for
 * items and passes the inActiveProducts flag. CopyResults writes the chosen item's code into the
 * current column and its name into a sibling column whose property name is derived from the
 * current one.
 */
using System;
using System.Collections.Generic;
using Prilelia.Excelerator.Sage200.Browses.Stocks;
using Prilelia.Excelerator.Types.Browse;
using Prilelia.Sage200.Finance.Server.Types.Stock;
using Prilelia.Sage200.Finance.Types;

namespace Prilelia.Excelerator.Sage200.Stock.Browses;

public class AlternativeStockItems : Stocks
{
    private readonly IStockAPI _stockAPI;

    public AlternativeStockItems(IStockAPI stockAPI, IBrowseExceleratorBaseParams browseExceleratorBaseParams) : base(browseExceleratorBaseParams)
    {
        _stockAPI = stockAPI ?? throw new ArgumentNullException(nameof(stockAPI));
    }

    /// <summary>
    /// This flag is passed straight to GetStockItems each time the list is loaded, so set it before
    /// the browse fetches data.
    /// </summary>
    public bool inActiveProducts { get; set; }

    protected override void ConfigureBrowse()
    {
        ItemSource.Caption = "Alternatives";
        base.ConfigureBrowse();
        // Multi-selection is switched off after the base call, so the final value is false
        // whatever the base setup assigned.
        IsMultiSelectionAllowed = false;
    }

    protected override void CopyResults(int useIndex, StockBrowseDTO resultSet)
    {
        string lResultPropertyName = CurrentRange.PropertyName.FullName();
        // Example: a property ending in AlternativeStockItemCode maps to one ending in
        // AlternativeStockItemName, and the name goes there. If the current name lacks that text,
        // Replace leaves it unchanged and both writes target the same property.
        string lDfPropertyName = lResultPropertyName.Replace("AlternativeStockItemCode", "AlternativeStockItemName");
        SpreadsheetIOAPI.PutValue(useIndex, lResultPropertyName, resultSet.Code);
        SpreadsheetIOAPI.PutValue(useIndex, lDfPropertyName, resultSet.Name);
    }

    protected override string FormCaption => "Alternative Stock Items";

    protected override IList<StockBrowseDTO> GetData()
    {
        return _stockAPI.GetStockItems(inActiveProducts);
    }
}
