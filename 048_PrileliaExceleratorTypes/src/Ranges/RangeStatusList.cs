/*
 * Keyed collection of range statuses, indexed by each status's full property name, with a typed
 * lookup that takes a property lambda.
 */
using System.Collections.ObjectModel;
using System.Linq.Expressions;
using Prilelia.API.Types.MetaData;
using Prilelia.Excelerator.Types.Exceptions;
using Prilelia.Excelerator.Types.MetaData;

namespace Prilelia.Excelerator.Types.Ranges
{
    public class RangeStatusList : KeyedCollection<string, RangeStatus>
    {
        /// <summary>
        /// Because the key comes from the full property name, adding two statuses with the same
        /// name throws.
        /// </summary>
        protected override string GetKeyForItem(RangeStatus item)
        {
            return item.PropertyName.FullName();
        }

        public RangeStatus Item<T>(Expression<System.Func<T, object>> expression)
        {
            var propName = ExUtils.GetFullPropertyName(expression);
            try
            {
                return base[propName];
            }
            catch (System.Collections.Generic.KeyNotFoundException)
            {
                // A missing key becomes an ExceleratorException that names the range; other
                // exceptions are rethrown unchanged.
                throw new ExceleratorException("Attempt to access excel range: " + propName + " that does not exist on the list");
            }
            catch (System.Exception)
            {
                throw;
            }
        }
    }
}
