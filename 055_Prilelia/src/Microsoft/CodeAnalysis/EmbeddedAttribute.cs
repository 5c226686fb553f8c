/*
 * Declares an empty internal sealed attribute class with no members.
 */
namespace Microsoft.CodeAnalysis
{
    using System;
    using System.Runtime.CompilerServices;

    internal sealed class EmbeddedAttribute : Attribute
    {
    }
}
