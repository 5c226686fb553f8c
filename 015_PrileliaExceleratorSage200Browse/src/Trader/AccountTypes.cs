/*
 * Account type browse on the select-name code-and-name base: the server browse services are read
 * from the constructor parameters, and GetData returns their account types under a fixed caption.
 */
using Prilelia.Excelerator.Sage200.Types.Browse;
using Prilelia.Sage200.Finance.Types.Browse;
using System;

namespace Prilelia.Excelerator.Sage200.Browses.Trader
{
    public class AccountTypes : CodeAndNameItemsSelectNameBrowse
    {
        private readonly IBrowseServicesServer _browseServicesServer;

        public AccountTypes(IBrowseServiceParams browseServicesServer) : base(browseServicesServer)
        {
            // Throws ArgumentNullException named BrowseServicesServer when the parameters carry no
            // server, before any data is requested.
            _browseServicesServer = browseServicesServer.BrowseServicesServer ??
                                    throw new ArgumentNullException(nameof(browseServicesServer.BrowseServicesServer));
        }

        protected override string FormCaption
        {
            get { return "Account Types"; }
        }

        protected override System.Collections.Generic.IList<DTO.Base.CodeAndNameDTO> GetData()
        {
            return _browseServicesServer.GetAccountTypes();
        }
    }
}
