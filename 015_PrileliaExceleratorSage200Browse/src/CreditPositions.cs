/*
 * Code-and-name browse of credit positions: rows come from the browse services server's
 * GetCreditPosition and the form is captioned Credit Positions, while display and copy-back are
 * left to the base class.
 */
using Prilelia.DTO.Base;
using Prilelia.Excelerator.Sage200.Types.Browse;
using Prilelia.Excelerator.Types.Browse;
using Prilelia.Sage200.Finance.Types.Browse;
using System;
using System.Collections.Generic;

namespace Prilelia.Excelerator.Sage200.Browses
{
    public class CreditPositions : CodeAndNameItemsBrowseNew
    {
        private readonly IBrowseServicesServer _browseServicesServer;

        public CreditPositions(IBrowseServiceParams browseServiceParams) : base(browseServiceParams)
        {
            // A missing server fails here at construction instead of at the first GetData.
            _browseServicesServer = browseServiceParams.BrowseServicesServer ?? throw new ArgumentNullException(nameof(browseServiceParams.BrowseServicesServer));
        }

        protected override string FormCaption => "Credit Positions";

        protected override IList<CodeAndNameDTO> GetData()
        {
            return _browseServicesServer.GetCreditPosition();
        }
    }
}
