/*
 * Defines internal attributes that carry nullable-reference annotations and the ref-safety rules
 * version; each constructor only stores its argument.
 */
namespace System.Runtime.CompilerServices
{
    [AttributeUsage(AttributeTargets.Class | AttributeTargets.Property | AttributeTargets.Field | AttributeTargets.Event | AttributeTargets.Parameter | AttributeTargets.ReturnValue | AttributeTargets.GenericParameter, AllowMultiple = false, Inherited = false)]
    internal sealed partial class NullableAttribute : Attribute
    {
        /// <summary>
        /// The single-byte form wraps the value in a one-element array, so NullableFlags is always
        /// read as an array.
        /// </summary>
        public NullableAttribute(byte value) { NullableFlags = new byte[] { value }; }
        /// <summary>
        /// The array form keeps a reference to the caller's array and does not copy it.
        /// </summary>
        public NullableAttribute(byte[] value) { NullableFlags = value; }
    }

    [AttributeUsage(AttributeTargets.Class | AttributeTargets.Struct | AttributeTargets.Method | AttributeTargets.Interface | AttributeTargets.Delegate, AllowMultiple = false, Inherited = false)]
    internal sealed partial class NullableContextAttribute : Attribute
    {
        public NullableContextAttribute(byte value) { Flag = value; }
    }

    [AttributeUsage(AttributeTargets.Module, AllowMultiple = false, Inherited = false)]
    internal sealed partial class RefSafetyRulesAttribute : Attribute
    {
        /// <summary>
        /// Version keeps the integer passed in, unchanged.
        /// </summary>
        public RefSafetyRulesAttribute(int version) { this.Version = version; }
    }
}
