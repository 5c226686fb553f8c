/*
 * Small code-and-name browse of shelf life time units, titled "Shelf Life Time Units", filled from
 * the stock API's GetShelfLifeType call.
 */
using System;
using System.Collections.Generic;
using Prilelia.DTO.Base;
using Prilelia.Excelerator.Sage200.Browses;
using Prilelia.Excelerator.Types.Browse;
using Prilelia.Sage200.Finance.Types;

namespace Prilelia.Excelerator.Sage200.Stock.Browses;

public class ShelfLifeTypes : SmallCodeAndNameItemsBrowseBase
{
    private readonly IStockAPI _stockAPI;

    public ShelfLifeTypes(IStockAPI stockAPI, IBrowseExceleratorBaseParams browseExceleratorBaseParams) : base(browseExceleratorBaseParams)
    {
        _stockAPI = stockAPI ?? throw new ArgumentNullException(nameof(stockAPI));
    }

    protected override string FormCaption => "Shelf Life Time Units";

    protected override IList<CodeAndNameDTO> GetData()
    {
        // Nothing is cached here, so each call asks the stock API again.
        return _stockAPI.GetShelfLifeType();
    }
}
