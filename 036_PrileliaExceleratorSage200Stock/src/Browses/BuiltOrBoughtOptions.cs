/*
 * Fills a code-and-name browse form captioned "Built Or Bought Options" with the list the stock
 * API's built-or-bought call returns. The base class decides when GetData runs and how the rows
 * are shown.
 */
using System;
using System.Collections.Generic;
using Prilelia.DTO.Base;
using Prilelia.Excelerator.Sage200.Browses;
using Prilelia.Sage200.Finance.Types;
using Prilelia.Excelerator.Types.Browse;
using Prilelia.Excelerator.UI;

namespace Prilelia.Excelerator.Sage200.Stock.Browses
{
  public class BuiltOrBoughtOptions : CodeAndNameItemsBrowseNew
  {
    private readonly IStockAPI _stockAPI;

    public BuiltOrBoughtOptions(IStockAPI stockAPI, IBrowseExceleratorBaseParams browseExceleratorBaseParams) : base(browseExceleratorBaseParams)
    {
      // Rejecting null here lets GetData call the API without its own null check.
      _stockAPI = stockAPI ?? throw new ArgumentNullException(nameof(stockAPI));
    }

    protected override string FormCaption => "Built Or Bought Options";

    protected override IList<CodeAndNameDTO> GetData()
    {
      return _stockAPI.BuiltOrBoughtOptions();
    }
  }
}
