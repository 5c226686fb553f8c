using System;
using System.Linq.Expressions;
using System.Reflection;

namespace Prilelia.API.Common
{
    public static class ReflectionHelper
    {
        /// <summary>
        /// The first name segment stands for obj itself and is skipped. For example,
        /// "Order.Rule.Name" returns obj.Rule.Name, and a single segment returns obj. A null in the
        /// middle of the path gives null; a missing property throws.
        /// </summary>
        public static object GetObjectFromNestedProperty(this object obj, string nestedPropertyName)
        {
            var owner = obj;
            var owningPropertyNames = nestedPropertyName.Split('.');
            if (owningPropertyNames.Length == 1)
                return obj;

            for (var i = 1; i <= owningPropertyNames.Length -1 ; i++)
            {
                if (owner == null) return null;
                owner = owner.GetType().GetProperty(owningPropertyNames[i]).GetValue(owner, null);
            }
            return owner;
        }
    }
}
