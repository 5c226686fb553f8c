using System.Reflection;

namespace Prilelia.Sage200.Server.Utility
{
    /// <summary>
    /// Looks an assembly up in the global assembly cache by its simple name.
    /// </summary>
    public static class AssemblyCache
    {
        /// <summary>
        /// The full name of the cached assembly with that simple name (the highest version), or
        /// null when the cache holds none.
        /// </summary>
        public static string GetFullAssemblyName(string name)
        {
            try
            {
#pragma warning disable 618
                return Assembly.LoadWithPartialName(name)?.FullName;
#pragma warning restore 618
            }
            catch (System.IO.FileLoadException)
            {
                return null;
            }
        }
    }
}
