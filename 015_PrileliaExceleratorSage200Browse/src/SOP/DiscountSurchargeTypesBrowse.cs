/*
 * Supplies a code-and-name browse, captioned "Discount or Surcharge", whose rows come from the
 * browse services server's discount and surcharge list. The server is taken from the parameter
 * bundle once and reused for every data request.
 */
using System.Collections.Generic;
using Prilelia.DTO.Base;
using Prilelia.Excelerator.Sage200.Types.Browse;
using Prilelia.Sage200.Finance.Types.Browse;

namespace Prilelia.Excelerator.Sage200.Browses.SOP
{
    public class DiscountSurchargeTypesBrowse : CodeAndNameItemsBrowseNew
    {
        #region Private Fields

        private readonly IBrowseServicesServer _browseServicesServer;

        #endregion

        #region Constructor

        public DiscountSurchargeTypesBrowse(IBrowseServiceParams browseServicesServer) : base(browseServicesServer)
        {
            // Fails at construction when the bundle carries no server, so GetData never works with
            // a null service.
            _browseServicesServer = browseServicesServer.BrowseServicesServer ?? throw new System.ArgumentNullException(nameof(browseServicesServer.BrowseServicesServer));
        }

        #endregion

        #region Abstract implementation

        protected override string FormCaption => "Discount or Surcharge";

        protected override IList<CodeAndNameDTO> GetData() => _browseServicesServer.GetDiscountAndSurcharge();

        #endregion
    }
}
