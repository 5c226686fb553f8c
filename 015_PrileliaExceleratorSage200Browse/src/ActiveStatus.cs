/*
 * Browse offering active-status values by name only, with the code column hidden. Each time the
 * browse asks for data, the list is fetched from the browse services server taken from the
 * injected params.
 */
using System;
using System.Collections.Generic;
using Prilelia.DTO.Base;
using Prilelia.Excelerator.Sage200.Types.Browse;
using Prilelia.Sage200.Finance.Types.Browse;

namespace Prilelia.Excelerator.Sage200.Browses
{
    public class ActiveStatus : CodeAndNameItemsBrowseNew
    {
        private readonly IBrowseServicesServer _browseServicesServer;

        public ActiveStatus(IBrowseServiceParams browseServicesServer) : base(browseServicesServer)
        {
            // A missing server fails here at construction rather than on the first data load.
            _browseServicesServer = browseServicesServer.BrowseServicesServer ??
                                    throw new ArgumentNullException(nameof(browseServicesServer.BrowseServicesServer));
        }

        protected override string FormCaption => "Active Status";

        protected override bool ShowCode => false;

        protected override IList<CodeAndNameDTO> GetData()
        {
            // Nothing is cached, so each call goes back to the server.
            return _browseServicesServer.GetActiveStatus();
        }
    }
}
