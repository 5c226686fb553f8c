/*
 * Base library exception that can fold a range, and optionally a line index, into its message text
 * and record the range and a help page under "range" and "HelpPage" in Data. The message-only and
 * inner-exception constructors record nothing extra.
 */
using System;

namespace Prilelia.Excelerator.Types.Exceptions
{
    public class ExceleratorException : ApplicationException
    {
        public ExceleratorException(string message) : base(message)
        {
        }
        /// <summary>
        /// A null or whitespace range leaves the message as is; otherwise "Bad key" with range
        /// "A1:B2" becomes "Bad key - A1:B2". The range is stored either way.
        /// </summary>
        public ExceleratorException(string message, string range) : base(string.IsNullOrWhiteSpace(range) ? message : message + " - " + range )
        {
            Data.Add("range", range);
        }

        public ExceleratorException(string message, string range, string helpPage) : this(message,range)
        {
            Data.Add("HelpPage", helpPage);
        }

        public ExceleratorException(string message, Exception ex) : base(message, ex)
        {

        }
        public ExceleratorException(string message,  Exception ex , string Range) : this(message,ex)
        {
            Data.Add("range", Range);
        }

        /// <summary>
        /// Example: index 3 gives "Bad key - range 'A1:B2' at line:3".
        /// </summary>
        public ExceleratorException(string message, string range, int index) : base(string.IsNullOrWhiteSpace(range) ? message : string.Format("{0} - range '{1}' at line:{2}", message, range, index))
        {
            Data.Add("range", range);
        }
    }
}
