
/*
 * Provides a supplier attachment and memo validator that adds no members beyond its constructor,
 * so all validation comes from the inherited validator.
 */
using Prilelia.Sage200.Finance.Server.Validation.Trader;
using Prilelia.Sage200.Server.Types.Interfaces;

using Prilelia.Sage200.Finance.Server.Validation.Trader;
using Sage.Utils.Helpers;

namespace Prilelia.Sage200.Supplier.Server.Validation
{
    public class SupplierAttachmentAndMemoValidator : AttachmentAndMemoValidator
    {
        /// <summary>
        /// Passes both providers unchanged to the base constructor and does nothing else.
        /// </summary>
        public SupplierAttachmentAndMemoValidator(IDateTimeProvider dateTimeprovider, ISageVersionProvider sageVersionProvider) : base(dateTimeprovider, sageVersionProvider)
        {

        }
    }
}
