/*
 * Declares no members of its own; all browse service behaviour comes from
 * BrowseServicesClientServer, with PriceBandsExLicence given as the licence type argument.
 */
using Prilelia.API.Types.Interfaces;
using Prilelia.API.Types.MetaData;
using Prilelia.API.Framework.MetaData;
using KeyTag = Prilelia.Sage200.Finance.Constants.KeyTag;
using Prilelia.Sage200.Finance.Server.Types.Browse;
using Prilelia.API.Framework.Licence;
using Prilelia.Sage200.Finance.Server.Types.PriceBook;
using Prilelia.Sage200.Finance;

namespace Prilelia.Sage200Enterprise.PriceBands
{
    public class PriceBandsBrowseServicesClientServer : BrowseServicesClientServer<PriceBandsExLicence>
    {
    }
  }
