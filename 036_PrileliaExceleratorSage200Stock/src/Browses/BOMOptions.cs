/*
 * Supplies the BOM options list to a code-and-name browse form captioned "BOM Options". The base
 * browse calls GetData, which passes the request straight to the stock API.
 */
using Prilelia.DTO.Base;
using Prilelia.Excelerator.Sage200.Browses;
using Prilelia.Excelerator.Types.Browse;
using Prilelia.Sage200.Finance.Types;
using System;
using System.Collections.Generic;

namespace Prilelia.Excelerator.Sage200.Stock.Browses
{
  public class BOMOptions : CodeAndNameItemsBrowseNew
  {
    private readonly IStockAPI _stockAPI;

    public BOMOptions(IStockAPI stockAPI, IBrowseExceleratorBaseParams browseExceleratorBaseParams) : base(browseExceleratorBaseParams)
    {
      // A null stock API fails here, when the browse is built, not later when it first loads data.
      _stockAPI = stockAPI ?? throw new ArgumentNullException(nameof(stockAPI));
    }

    protected override string FormCaption => "BOM Options";

    protected override IList<CodeAndNameDTO> GetData()
    {
      return _stockAPI.BOMOptions();
    }
  }
}
