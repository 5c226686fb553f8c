/*
 * Shared base class providing the CheckLicence step used by browse services.
 */
namespace Prilelia.Sage200.Finance.Server.CoreBrowse
{
    public abstract class BrowseServicesBase
    {
        protected void CheckLicence()
        {
        }
    }
}
