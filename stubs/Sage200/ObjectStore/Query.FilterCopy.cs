// Stand-in for the Sage 200 SDK (not the real SDK): Sage.ObjectStore members that the sales order,
// invoicing, purchase order, order payment allocation and tax settlement servers call.
namespace Sage.ObjectStore
{
    public partial class Filter
    {
        /// <summary>A filter on the same column, operator and value as another.</summary>
        public Filter(Filter filter) : this(filter.Name, filter.Operator, filter.Value)
        {
        }
    }
}
