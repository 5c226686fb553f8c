// Stand-in for Spring.NET (Spring.Core): Spring.Core.TypeResolution, turning the type names written
// in configuration ("Namespace.Type, Assembly") into types.
using System;
using System.Collections.Generic;
using System.Reflection;

namespace Spring.Core.TypeResolution
{
    public static partial class TypeResolutionUtils
    {
        private static readonly Dictionary<string, Type> Aliases = new Dictionary<string, Type>(StringComparer.OrdinalIgnoreCase)
        {
            { "int", typeof(int) }, { "Integer", typeof(int) }, { "long", typeof(long) }, { "short", typeof(short) },
            { "string", typeof(string) }, { "bool", typeof(bool) }, { "Boolean", typeof(bool) }, { "double", typeof(double) },
            { "decimal", typeof(decimal) }, { "float", typeof(float) }, { "Single", typeof(float) }, { "DateTime", typeof(DateTime) },
            { "Date", typeof(DateTime) }, { "object", typeof(object) }, { "char", typeof(char) }, { "byte", typeof(byte) },
        };

        /// <summary>
        /// Resolves "Full.Name, Assembly" (the assembly is loaded from the application's folder),
        /// a full name of a type in an assembly already loaded, or a short alias such as "int".
        /// </summary>
        public static Type ResolveType(string typeName)
        {
            if (string.IsNullOrWhiteSpace(typeName)) throw new ArgumentException("A type name is required.", nameof(typeName));
            typeName = typeName.Trim();
            if (Aliases.TryGetValue(typeName, out Type alias)) return alias;
            // Generic type names written with angle brackets, such as List<int>, are not resolved
            // by this stub, unlike Spring.NET, which resolves them.
            if (typeName.EndsWith("[]", StringComparison.Ordinal))
            {
                return ResolveType(typeName.Substring(0, typeName.Length - 2)).MakeArrayType();
            }
            Type type = Type.GetType(typeName, false, true);
            if (type != null) return type;
            int comma = typeName.IndexOf(',');
            if (comma > 0 && typeName.IndexOf('[') < 0)
            {
                string name = typeName.Substring(0, comma).Trim();
                string assemblyName = typeName.Substring(comma + 1).Trim();
                Assembly assembly = LoadAssembly(assemblyName);
                type = assembly?.GetType(name, false, true);
                if (type != null) return type;
            }
            else if (comma < 0)
            {
                foreach (Assembly assembly in AppDomain.CurrentDomain.GetAssemblies())
                {
                    type = assembly.GetType(typeName, false, true);
                    if (type != null) return type;
                }
            }
            throw new TypeLoadException("Could not load type from string value '" + typeName + "'.");
        }

        internal static Assembly LoadAssembly(string assemblyName)
        {
            foreach (Assembly loaded in AppDomain.CurrentDomain.GetAssemblies())
            {
                if (string.Equals(loaded.GetName().Name, assemblyName, StringComparison.OrdinalIgnoreCase)) return loaded;
            }
            try
            {
                return Assembly.Load(assemblyName);
            }
            catch (System.IO.IOException)
            {
                string path = System.IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, assemblyName + ".dll");
                return System.IO.File.Exists(path) ? Assembly.LoadFrom(path) : null;
            }
        }
    }
}
