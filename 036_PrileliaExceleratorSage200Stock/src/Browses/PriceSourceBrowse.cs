/*
 * Browses pricing sources from the stock API, with the code column hidden. It writes the chosen
 * source's name into the current cell, and loading the data also sets the list caption from the
 * first source's code.
 */
using System;
using System.Collections.Generic;
using Prilelia.DTO.Base;
using Prilelia.Excelerator.Sage200.Browses;
using Prilelia.Excelerator.Types.Browse;
using Prilelia.Sage200.Finance.Types;

namespace Prilelia.Excelerator.Sage200.Stock.Browses;

public class PriceSourceBrowse : CodeAndNameItemsBrowseNew
{
    private readonly IStockAPI _stockAPI;

    public PriceSourceBrowse(IStockAPI stockAPI, IBrowseExceleratorBaseParams browseExceleratorBaseParams) : base(browseExceleratorBaseParams)
    {
        _stockAPI = stockAPI ?? throw new ArgumentNullException(nameof(stockAPI));
    }

    protected override string FormCaption => "Price Source";

    protected override void CopyResults(int lineIndex, CodeAndNameDTO resultSet)
    {
        SpreadsheetIOAPI.PutValue(lineIndex, CurrentRange.PropertyName.FullName(), resultSet.Name);
    }

    protected override bool ShowCode => false;

    protected override IList<CodeAndNameDTO> GetData()
    {
        var lPriceSources = _stockAPI.GetPricingSource();
        // The caption changes only when at least one source came back. A null or empty result
        // leaves the existing caption and is returned as it is.
        if (lPriceSources != null && lPriceSources.Count > 0)
        {
            ItemSource.Caption = lPriceSources[0].Code;
        }

        return lPriceSources;
    }
}
