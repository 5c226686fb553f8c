/*
 * A code-and-name picker browse for salutations; GetData returns the server's salutation list, and
 * the description is switched off through ShowDescription.
 */
using Prilelia.DTO.Base;
using Prilelia.Excelerator.Sage200.Types.Browse;
using Prilelia.Sage200.Finance.Types.Browse;
using System;
using System.Collections.Generic;

namespace Prilelia.Excelerator.Sage200.Browses
{
    public class Salutations : CodeAndNameItemsBrowseNew
    {
        private readonly IBrowseServicesServer _browseServicesServer;
        public Salutations(IBrowseServiceParams browseServiceParams) : base(browseServiceParams)
        {
            // A null server is rejected here, after the base constructor has run, so the failure
            // happens when the browse is built.
            this._browseServicesServer = browseServiceParams.BrowseServicesServer ?? throw new ArgumentNullException("BrowseServicesServer");
        }

        protected override string FormCaption => "Salutations";
        /// <summary>
        /// Turns off the base's ShowDescription setting for this browse only.
        /// </summary>
        protected override bool ShowDescription => false;
        protected override IList<CodeAndNameDTO> GetData()
        {
            return _browseServicesServer.GetSalutations();
        }
    }
}
