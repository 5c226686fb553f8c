/*
 * Reflection binder that converts incoming cell values to the member's type in ChangeType. Field,
 * method and property binding and argument reordering all go straight to Type.DefaultBinder.
 * Nullable double, DateTime, decimal, int and short targets use the VB Conversions routines. Every
 * other target goes through Convert.ChangeType with the given culture.
 */
using System;
using System.Globalization;
using System.Reflection;
using Microsoft.VisualBasic.CompilerServices;
using Prilelia.Excelerator.Types.Exceptions;

namespace Prilelia.Excelerator.Core
{
    /// <summary>
    /// Reflection binder that converts cell values in ChangeType, as 002's VB ExcelBinder does for
    /// the VB SpreadsheetIOAPI (that class is Friend to its own assembly). All other members pass
    /// straight to Type.DefaultBinder.
    /// </summary>
    internal class ExcelBinder : Binder
    {
        /// <summary>
        /// Read only when Convert.ChangeType throws NotSupportedException, to name the range in the
        /// exception message; a null value leaves the name blank.
        /// </summary>
        public string CurrentRange { get; set; }

        public override FieldInfo BindToField(BindingFlags bindingAttr, FieldInfo[] match, object value, CultureInfo culture)
        {
            return Type.DefaultBinder.BindToField(bindingAttr, match, value, culture);
        }

        public override MethodBase BindToMethod(BindingFlags bindingAttr, MethodBase[] match, ref object[] args, ParameterModifier[] modifiers, CultureInfo culture, string[] names, out object state)
        {
            return Type.DefaultBinder.BindToMethod(bindingAttr, match, ref args, modifiers, culture, names, out state);
        }

        public override object ChangeType(object value, Type type, CultureInfo culture)
        {
            // Convert.ChangeType cannot target Nullable<T>, so these underlying types use the VB
            // conversions: a null value gives 0 or the minimum date, never null.
            if (Nullable.GetUnderlyingType(type) != null)
            {
                // For an int? target this is int, the same type Nullable.GetUnderlyingType
                // returned above.
                var underlying = type.GetGenericArguments()[0];
                if (underlying == typeof(double))
                    return Conversions.ToDouble(value);
                if (underlying == typeof(DateTime))
                    return Conversions.ToDate(value);
                if (underlying == typeof(decimal))
                    return Conversions.ToDecimal(value);
                if (underlying == typeof(int))
                    return Conversions.ToInteger(value);
                // Any other nullable type, such as bool?, falls through to Convert.ChangeType
                // below.
                if (underlying == typeof(short))
                    return Conversions.ToShort(value);
            }

            // Only NotSupportedException becomes an ExceleratorException; a FormatException,
            // InvalidCastException or OverflowException reaches the caller unchanged. For example,
            // "abc" converted to int throws FormatException and is not wrapped.
            try
            {
                return Convert.ChangeType(value, type, culture);
            }
            catch (NotSupportedException)
            {
                throw new ExceleratorException("Unable to convert the value " + value + " in range:" + CurrentRange);
            }
        }

        public override void ReorderArgumentArray(ref object[] args, object state)
        {
            Type.DefaultBinder.ReorderArgumentArray(ref args, state);
        }

        public override MethodBase SelectMethod(BindingFlags bindingAttr, MethodBase[] match, Type[] types, ParameterModifier[] modifiers)
        {
            return Type.DefaultBinder.SelectMethod(bindingAttr, match, types, modifiers);
        }

        public override PropertyInfo SelectProperty(BindingFlags bindingAttr, PropertyInfo[] match, Type returnType, Type[] indexes, ParameterModifier[] modifiers)
        {
            return Type.DefaultBinder.SelectProperty(bindingAttr, match, returnType, indexes, modifiers);
        }
    }
}
