/*
 * Supplies a code-and-name browse, captioned "Payment Methods". It asks the browse services server
 * held in the parameter bundle for its rows each time data is requested.
 */
using System.Collections.Generic;
using Prilelia.DTO.Base;
using Prilelia.Excelerator.Sage200.Types.Browse;
using Prilelia.Sage200.Finance.Types.Browse;

namespace Prilelia.Excelerator.Sage200.Browses.SOP
{
    public class PaymentMethodsBrowse : CodeAndNameItemsBrowseNew
    {
        #region Private Fields

        private readonly IBrowseServicesServer _browseServicesServer;

        #endregion

        #region Constructor

        public PaymentMethodsBrowse(IBrowseServiceParams browseServicesServer) : base(browseServicesServer)
        {
            // Throws at construction when the bundle has no server, which keeps GetData free of
            // null checks.
            _browseServicesServer = browseServicesServer.BrowseServicesServer ?? throw new System.ArgumentNullException(nameof(browseServicesServer.BrowseServicesServer));
        }

        #endregion

        #region Abstract implementation

        protected override string FormCaption => "Payment Methods";

        protected override IList<CodeAndNameDTO> GetData() => _browseServicesServer.GetPaymentMethods();

        #endregion
    }
}
