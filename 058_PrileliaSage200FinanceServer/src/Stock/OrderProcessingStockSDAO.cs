namespace Prilelia.Sage200.Finance.Server.Stock
{
    using Sage.Accounting.Stock;
    using Types;
    using Prilelia.Sage200.Types;
    using Prilelia.Sage200.Types.DAO;

    /// <summary>
    /// Stock engine class to enable additional methods to be added/overridden via the custom bindings
    /// </summary>
    public class OrderProcessingStockSDAO : StockSDAO
    {
        /// <summary>
        /// Initialise custom Order Processing Stock SDAO
        /// </summary>
        /// <param name="daoServiceAggregate">DAO Service Aggregate providing access to Sage objects</param>
        public OrderProcessingStockSDAO(IDAOServiceAggregate daoServiceAggregate)
            : base(daoServiceAggregate)
        {
        }
    }
}
