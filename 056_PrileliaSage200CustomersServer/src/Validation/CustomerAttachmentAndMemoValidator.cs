/*
 * Gives customers their own attachment and memo validator type, adding no members so all
 * validation comes from the base class.
 */
using Prilelia.Sage200.Finance.Server.Validation.Trader;
using Prilelia.Sage200.Server.Types.Interfaces;

namespace Prilelia.Sage200.Customers.Server.Validation
{
    public class CustomerAttachmentAndMemoValidator : AttachmentAndMemoValidator
    {
        /// <summary>
        /// Forwards both providers unchanged to the base constructor.
        /// </summary>
        public CustomerAttachmentAndMemoValidator(IDateTimeProvider dateTimeprovider, ISageVersionProvider sageVersionProvider) : base(dateTimeprovider, sageVersionProvider)
        {
        }
    }
}
