/*
 * Warehouse browse whose list comes from the browse services' GetWarehouses. The services object
 * is kept in a protected field so subclasses, such as the default-warehouse browse, can fall back
 * to the same full list.
 */
using System.Collections.Generic;
using Prilelia.DTO.Base;
using Prilelia.Excelerator.Sage200.Stock.Browses;
using Prilelia.Excelerator.Types.Browse;
using Prilelia.Sage200.Finance.Types;

namespace Prilelia.Excelerator.Sage200.Stock.Browses;

public class Warehouse : Prilelia.Excelerator.Sage200.Browses.Stocks.Warehouses
{
    protected readonly ISTBrowseServices StBrowseServices;

    public Warehouse(ISTBrowseServices stBrowseServices, IBrowseExceleratorBaseParams browseExceleratorBaseParams) : base(browseExceleratorBaseParams)
    {
        StBrowseServices = stBrowseServices;
    }

    protected override IList<CodeAndNameDTO> GetData()
    {
        return StBrowseServices.GetWarehouses();
    }
}
