/*
 * Order priority browse: it fetches code-and-name items from the server browse services taken from
 * the constructor parameters, and shows them under a fixed caption with ShowDescription turned
 * off.
 */
using Prilelia.DTO.Base;
using Prilelia.Excelerator.Sage200.Types.Browse;
using Prilelia.Sage200.Finance.Types.Browse;
using System;
using System.Collections.Generic;

namespace Prilelia.Excelerator.Sage200.Browses
{
    public class OrderPriorities : CodeAndNameItemsBrowseNew
    {
        private readonly IBrowseServicesServer _browseServicesServer;

        public OrderPriorities(IBrowseServiceParams browseServiceParams) : base(browseServiceParams)
        {
            // nameof over a member access yields only the last name, so the exception reports the
            // parameter as BrowseServicesServer.
            _browseServicesServer = browseServiceParams.BrowseServicesServer ??
                                    throw new ArgumentNullException(nameof(browseServiceParams.BrowseServicesServer));
        }

        protected override string FormCaption
        {
            get { return @"Order Priorities"; }
        }

        protected override bool ShowDescription
        {
            get { return false; }
        }

        protected override IList<CodeAndNameDTO> GetData()
        {
            return _browseServicesServer.GetOrderPriorities();
        }
    }
}
