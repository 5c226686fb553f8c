namespace System.Runtime.CompilerServices;

using System;

/// <summary>
/// This attribute is ignored by the language; it is used to store metadata about the
/// presence of nullable reference types in referenced assemblies.
/// </summary>
[AttributeUsage(
    AttributeTargets.Class |
    AttributeTargets.Property |
    AttributeTargets.Field |
    AttributeTargets.Event |
    AttributeTargets.Parameter | 
    AttributeTargets.ReturnValue |
    AttributeTargets.GenericParameter,
    AllowMultiple = false,
    Inherited = false)]
internal sealed partial class NullableAttribute : Attribute
{
    /// <summary>
    /// A single flag is stored as a one-element array so both constructors fill NullableFlags the
    /// same way.
    /// </summary>
    public NullableAttribute(byte flag) => NullableFlags = new byte[] { flag };

    public NullableAttribute(byte[] flags) => NullableFlags = flags;
}
