using System;
using Prilelia.Excelerator.Types.Browse;
using Prilelia.Excelerator.Types.MetaData;

namespace Prilelia.Excelerator.UI.BrowseCore
{
    /// <summary>
    /// This class used to create the ColumnDetail entities that in turn are 
    /// used to define the columns for each of the Browses (ClassicBrowses)
    /// </summary>
    /// <typeparam name="T"></typeparam>
    public class ColumnFactory<T>
    {
        /// <summary>
        /// The bound member name is taken from the expression, so it follows property renames. The
        /// caption is independent of it.
        /// </summary>
        public ColumnDetails Create(string caption, System.Linq.Expressions.Expression<Func<T, object>> expression)
        {
            return new ColumnDetails(caption, ExUtils.GetMemberName<T>(expression));
        }

        /// <summary>
        /// As above, with an explicit column width.
        /// </summary>
        public ColumnDetails Create(string caption, System.Linq.Expressions.Expression<Func<T, object>> expression, int columnWidth)
        {
            return new ColumnDetails(caption, ExUtils.GetMemberName<T>(expression), columnWidth);
        }
    }
}
