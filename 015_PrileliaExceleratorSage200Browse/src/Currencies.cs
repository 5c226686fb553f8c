/*
 * A code-and-name picker browse listing currencies; it keeps the browse services server from its
 * parameters, returns that server's currency list from GetData, and replaces the caption and
 * window size with its own values.
 */
using Prilelia.DTO.Base;
using Prilelia.Excelerator.Sage200.Types.Browse;
using Prilelia.Sage200.Finance.Types.Browse;
using System;
using System.Collections.Generic;

namespace Prilelia.Excelerator.Sage200.Browses
{
    public class Currencies : CodeAndNameItemsBrowseNew
    {
        private readonly IBrowseServicesServer _browseServicesServer;
        public Currencies(IBrowseServiceParams browseServiceParams) : base(browseServiceParams)
        {
            // The base constructor has already run; a null server throws here, before any data
            // request.
            this._browseServicesServer = browseServiceParams.BrowseServicesServer ?? throw new ArgumentNullException("BrowseServicesServer");
        }

        protected override string FormCaption => "Currencies";

        protected override IList<CodeAndNameDTO> GetData()
        {
            return _browseServicesServer.GetCurrencies();
        }

        /// <summary>
        /// Fixed size of 500 high by 700 wide, used in place of the base's default.
        /// </summary>
        protected override int OverrideHeight => 500;

        protected override int OverrideWidth => 700;

    }
}
