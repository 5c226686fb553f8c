/*
 * A code-and-name picker browse listing countries, captioned "Country Code"; the base browse
 * drives it and calls the GetData override to fetch the rows from the browse services server taken
 * from the constructor parameters.
 */
using Prilelia.DTO.Base;
using Prilelia.Excelerator.Sage200.Types.Browse;
using Prilelia.Sage200.Finance.Types.Browse;
using System;
using System.Collections.Generic;

namespace Prilelia.Excelerator.Sage200.Browses
{
    public class CountryCodes : CodeAndNameItemsBrowseNew
    {
        private readonly IBrowseServicesServer _browseServicesServer;
        public CountryCodes(IBrowseServiceParams browseServicesServer) : base(browseServicesServer)
        {
            // The base constructor runs first; a null server is then rejected here, so a missing
            // dependency fails at construction rather than later when GetData is called.
            _browseServicesServer = browseServicesServer.BrowseServicesServer         ?? throw new ArgumentNullException("BrowseServicesServer");
        }


        protected override string FormCaption => "Country Code";


        protected override IList<CodeAndNameDTO> GetData()
        {
            return _browseServicesServer.GetCountries();
        }
    }
}
