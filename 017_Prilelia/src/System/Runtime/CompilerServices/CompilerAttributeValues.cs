namespace System.Runtime.CompilerServices
{
    // The values the compiler's attribute classes in this folder keep (their constructors set them).
    internal sealed partial class NullableAttribute
    {
        public readonly byte[] NullableFlags;
    }

    internal sealed partial class NullableContextAttribute
    {
        public readonly byte Flag;
    }

    internal sealed partial class RefSafetyRulesAttribute
    {
        public readonly int Version;
    }
}
