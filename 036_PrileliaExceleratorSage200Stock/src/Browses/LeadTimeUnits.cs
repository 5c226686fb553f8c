/*
 * Lists lead time units from the stock API. On selection, it writes only the unit's name into the
 * current cell, with the text "TimeUnit" stripped out.
 */
using System;
using System.Collections.Generic;
using Prilelia.DTO.Base;
using Prilelia.Excelerator.Sage200.Browses;
using Prilelia.Excelerator.Types.Browse;
using Prilelia.Excelerator.Types.MetaData;
using Prilelia.Sage200.Finance.Types;

namespace Prilelia.Excelerator.Sage200.Stock.Browses;

public class LeadTimeUnits : CodeAndNameItemsBrowseNew
{
    private readonly IStockAPI _stockAPI;

    public LeadTimeUnits(IStockAPI stockAPI, IBrowseExceleratorBaseParams browseExceleratorBaseParams) : base(browseExceleratorBaseParams)
    {
        _stockAPI = stockAPI ?? throw new ArgumentNullException(nameof(stockAPI));
    }

    protected override string FormCaption => "Lead Time Units";

    protected override IList<CodeAndNameDTO> GetData()
    {
        return _stockAPI.GetLeadTimeUnits();
    }

    protected override void CopyResults(int lineIndex, CodeAndNameDTO resultSet)
    {
        // Example: a name such as "DayTimeUnit" is written as "Day". Every occurrence is removed,
        // and a name without that text is written unchanged.
        SpreadsheetIOAPI.PutValue(lineIndex, CurrentRange.PropertyName.FullName(), resultSet.Name.Replace("TimeUnit", ""));
    }
}
