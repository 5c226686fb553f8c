/*
 * Adds credit-note add and amend permission checks to the general module access checks; both
 * methods are marked as needing company permission.
 */
using Prilelia.DTO.Base.Attributes;
using Prilelia.DTO.Base.Interfaces;
using Prilelia.Sage200.Server.Types.Interfaces;

namespace Prilelia.Sage200.Invoicing.Server
{
    public interface IInvoicingModuleAccessCheck : IModuleAccessCheck, IReset
    {
        [CompanyPermissionRequired]
        bool CanAddCreditNote();

        [CompanyPermissionRequired]
        bool CanAmendCreditNote();
    }
}
