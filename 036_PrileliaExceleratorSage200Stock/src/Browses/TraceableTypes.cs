/*
 * Fills a small code-and-name browse captioned "Traceable Types" with the traceable types the
 * stock API returns. Unlike the other option lists here, it derives from the small-items browse
 * base.
 */
using System;
using System.Collections.Generic;
using Prilelia.DTO.Base;
using Prilelia.Excelerator.Sage200.Browses;
using Prilelia.Sage200.Finance.Types;
using Prilelia.Excelerator.Types.Browse;

namespace Prilelia.Excelerator.Sage200.Stock.Browses
{
  public class TraceableTypes : SmallCodeAndNameItemsBrowseBase
  {
    private readonly IStockAPI _stockAPI;

    public TraceableTypes(IStockAPI stockAPI, IBrowseExceleratorBaseParams browseExceleratorBaseParams) : base(browseExceleratorBaseParams)
    {
      // A null API fails at construction instead of inside GetData.
      _stockAPI = stockAPI ?? throw new ArgumentNullException(nameof(stockAPI));
    }

    protected override string FormCaption => "Traceable Types";

    protected override IList<CodeAndNameDTO> GetData()
    {
      return _stockAPI.GetTraceableTypes();
    }
  }
}
