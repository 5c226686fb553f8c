// Stand-in for Spring.NET (Spring.Core): Spring.Util.AssertUtils, the argument checks the program calls.
using System;

namespace Spring.Util
{
    public static partial class AssertUtils
    {
        /// <summary>Throws ArgumentNullException naming the argument when it is null.</summary>
        public static void ArgumentNotNull(object argument, string name)
        {
            if (argument == null)
            {
                throw new ArgumentNullException(name, "Argument '" + name + "' must not be null.");
            }
        }

        public static void ArgumentNotNull(object argument, string name, string message)
        {
            if (argument == null)
            {
                throw new ArgumentNullException(name, message);
            }
        }

        /// <summary>Throws ArgumentException when the string is null, empty or only whitespace.</summary>
        public static void ArgumentHasText(string argument, string name)
        {
            ArgumentNotNull(argument, name);
            if (argument.Trim().Length == 0)
            {
                throw new ArgumentException("Argument '" + name + "' must contain text.", name);
            }
        }
    }
}
