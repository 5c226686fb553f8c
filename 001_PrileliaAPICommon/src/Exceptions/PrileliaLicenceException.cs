/*
 * Application exception for licence failures; the LicenceError overload prefixes the error's
 * ErrorString with "Product not licenced:".
 */
using System;
using Prilelia.API.Types.Licence;

namespace Prilelia.API.Common.Exceptions
{
    public class PrileliaLicenceException : ApplicationException
    {
        public PrileliaLicenceException(string message):
            base(message)
        {}

        public PrileliaLicenceException(LicenceError licenceError) :
            base("Product not licenced:" + licenceError.ErrorString)
        { }
    }
}
