/*
 * Builds and parses names for one property of one element of an array-valued member, in the form
 * BaseType.ArrayProperty_Index.Property. ArrayPropNameBuilder holds the four parts and converts
 * them to and from that string. ArrayPropertyName reads the array member from a lambda once, then
 * adds the item member and index on each FullName call.
 */
using System;
using System.Linq.Expressions;

namespace Prilelia.Excelerator.Types.MetaData
{
    public class ArrayPropNameBuilder
    {
        public ArrayPropNameBuilder()
        { }

        public ArrayPropNameBuilder(int arrayIndex, string propertyName, string baseType, string arrayPropertyName)
        {
            ArrayIndex = arrayIndex;
            PropertyName = propertyName;
            BaseType = baseType;
            ArrayPropertyName = arrayPropertyName;
        }

        public ArrayPropNameBuilder(string fullName)
        {
            FullName = fullName;
        }

        public int ArrayIndex { get; set; }
        public string PropertyName { get; set; }
        public string BaseType { get; set; }
        public string ArrayPropertyName { get; set; }

        /// <summary>
        /// For example, BaseType Order, ArrayPropertyName Lines, ArrayIndex 2 and PropertyName Qty
        /// give "Order.Lines_2.Qty".
        /// </summary>
        public string FullName
        {
            get { return string.Format("{0}.{1}_{2}.{3}", BaseType, ArrayPropertyName, ArrayIndex, PropertyName); }
            set
            {
                // Parsing needs exactly three dot-separated parts, and a middle part with exactly
                // one underscore, so a name with extra dots or underscores throws; a non-numeric
                // index makes Convert.ToInt32 throw.
                var arr = value.Split('.');
                if (arr.Length < 3 || arr.Length > 3)
                    throw new Exception("Invalid array fullname " + value);
                BaseType = arr[0];
                var arrayPropertyParts = arr[1].Split('_');
                if (arrayPropertyParts.Length < 2 || arrayPropertyParts.Length > 2)
                    throw new Exception("Invalid array fullname array property" + value);
                ArrayPropertyName = arrayPropertyParts[0];
                ArrayIndex = Convert.ToInt32(arrayPropertyParts[1]);

                PropertyName = arr[2];
            }
        }
    }

    public abstract class ArrayPropertyName<TArray, TItem>
    {
        public ArrayPropertyName(Expression<Func<TArray, object>> exprArray)
        {
            var exprBody = exprArray.Body;
            _arrayName = ExUtils.GetMemberName(exprBody);
        }

        private string _arrayName;

        public string FullName(Expression<Func<TItem, object>> exprItem, int arrayIndex)
        {
            var exprBody = exprItem.Body;
            var nameBuilder = new ArrayPropNameBuilder(arrayIndex, ExUtils.GetMemberName(exprBody), typeof(TArray).Name,
                _arrayName);
            return string.Format(nameBuilder.FullName);
        }
    }
}
