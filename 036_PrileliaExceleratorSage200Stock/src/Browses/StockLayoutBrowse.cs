/*
 * Document layout browse for stock. It passes the stock document type and the "Stock" key to the
 * shared layout browse and adds only the "Stock Layouts" caption.
 */
using Prilelia.Excelerator.Sage200.Browses.BaseBrowses;
using Prilelia.Excelerator.Sage200.Types.Browse;
using Prilelia.Sage200.Finance.Types;

namespace Prilelia.Excelerator.Sage200.Stock.Browses;

public class StockLayoutBrowse : DocumentLayoutBaseBrowse
{
    public StockLayoutBrowse(IBrowseServiceParams browseServiceParams) : base(browseServiceParams, DocumentTypeEnum.Stock, "Stock")
    {

    }

    protected override string FormCaption => "Stock Layouts";

}
