/*
 * Application exception that carries only a message, with no extra state.
 */
using System;

namespace Prilelia.API.Common.Exceptions
{
    public class ServiceException : ApplicationException
    {
        public ServiceException(string message) :
            base (message)
        {            
        }
    }
}
