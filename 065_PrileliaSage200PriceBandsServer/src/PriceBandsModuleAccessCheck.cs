/*
 * Maps price band module permissions onto form-level authorisation checks. Enquire, add and delete
 * all depend on the price bands form, while amend depends on the band prices form.
 */
using Prilelia.Sage200.Server.Core;
using Prilelia.Sage200.Server.Types.Interfaces;

namespace Prilelia.Sage200.PriceBands.Server;

public class PriceBandsModuleAccessCheck : ModuleAccessCheckBase
{
    public PriceBandsModuleAccessCheck(IAuthorisationCheck authorisationCheck)
        : base(authorisationCheck)
    {
    }

    public override bool CanEnquire() => _authorisationCheck.IsAllowed("Sage.MMS.PriceBook.PriceBandsForm");

    /// <summary>
    /// True whenever the price bands form is allowed, because CanAdd and CanEnquire both check that
    /// same form.
    /// </summary>
    public override bool NeedAccess() => CanAdd() || CanEnquire();

    public override bool CanAdd() => _authorisationCheck.IsAllowed("Sage.MMS.PriceBook.PriceBandsForm");

    public override bool CanAmend() => _authorisationCheck.IsAllowed("Sage.MMS.PriceBook.PriceBandPricesForm");

    /// <summary>
    /// Delete follows add, so it rests on the price bands form as well.
    /// </summary>
    public override bool CanDelete() => CanAdd();
}
