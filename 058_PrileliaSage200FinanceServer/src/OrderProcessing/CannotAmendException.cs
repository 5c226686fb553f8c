/*
 * Exception whose message embeds the analysis code value that cannot be amended.
 */
using System;
namespace Prilelia.Sage200.Finance.Server.OrderProcessing
{
    public class CannotAmendException : Exception
    {
        public CannotAmendException(string value) : base(string.Format("Cannot amend analysis code '{0}'", value))
        {
            
        }
    }
}
