/*
 * Defines an internal attribute that records one byte flag. It is allowed once per class, struct,
 * method, interface or delegate and is not inherited.
 */
namespace System.Runtime.CompilerServices;

using System;

[AttributeUsage(
    AttributeTargets.Class |
    AttributeTargets.Struct |
    AttributeTargets.Method |
    AttributeTargets.Interface |
    AttributeTargets.Delegate,
    AllowMultiple = false,
    Inherited = false)]
internal sealed partial class NullableContextAttribute : Attribute
{
    public NullableContextAttribute(byte flag) => Flag = flag;
}
