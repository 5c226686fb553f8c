/*
 * Exposes the stock options service unchanged under a manufacturing type, adding nothing.
 */
using Prilelia.Excelerator.Sage200.Stock;

namespace Prilelia.Excelerator.Sage200.Manufacturing
{
    public class ManufacturingOptionsService : StockOptionsService
    {
        public ManufacturingOptionsService()
        {
        }
    }
}
