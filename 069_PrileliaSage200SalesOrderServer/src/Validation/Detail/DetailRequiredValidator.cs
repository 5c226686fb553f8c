/*
 * Declares a class whose only member is an empty parameterless constructor.
 */
using Prilelia.API.Types;


namespace Prilelia.Sage200.SalesOrder.Server.Validation.Detail
{
    public class DetailRequiredValidator
    {
        public DetailRequiredValidator()
        {
        }

    }
}
