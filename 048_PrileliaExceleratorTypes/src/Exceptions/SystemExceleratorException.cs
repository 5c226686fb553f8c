/*
 * Offers the same constructor shapes as its base, but its range and indexed forms always add the
 * range text, even when the range is blank.
 */
using System;

namespace Prilelia.Excelerator.Types.Exceptions
{
    public class SystemExceleratorException : ExceleratorException
    {
        public SystemExceleratorException(string message) : base(message)
        {
        }
        /// <summary>
        /// Chains to the message-only base constructor, which stores nothing in Data, so the range
        /// is added only here.
        /// </summary>
        public SystemExceleratorException(string message, string range) : base(message + " - " + range)
        {
            Data.Add("range", range);
        }

        public SystemExceleratorException(string message, Exception ex) : base(message, ex)
        {

        }
        public SystemExceleratorException(string message,  Exception ex , string Range) : this(message,ex)
        {
            Data.Add("range", Range);
        }

        public SystemExceleratorException(string message, string range, int index) : base(string.Format("{0} - range '{1}' at line:{2}", message, range, index))
        {
            Data.Add("range", range);
        }
    }
}
