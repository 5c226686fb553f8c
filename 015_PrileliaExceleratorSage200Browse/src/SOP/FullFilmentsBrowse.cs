/*
 * Supplies a code-and-name browse of fulfilments taken from the SOP browse services. The overrides
 * hide the code and set CopyNameToSheet to true.
 */
using System.Collections.Generic;
using Prilelia.DTO.Base;
using Prilelia.Excelerator.Sage200.Types.Browse;
using Prilelia.Sage200.Finance.Types;

namespace Prilelia.Excelerator.Sage200.Browses.SOP
{
    public class FullFilmentsBrowse : CodeAndNameItemsBrowseNew
    {
        #region Private Fields

        private readonly ISOPBrowseServices _browseServicesServer;

        #endregion

        #region Constructor

        public FullFilmentsBrowse(ISOPBrowseServices browseServicesServer, IBrowseServiceBaseParams browseServiceBaseParams) : base(browseServiceBaseParams)
        {
            // This service is injected directly instead of being read from the base parameters, so
            // a null argument is rejected here and GetData can rely on it.
            _browseServicesServer = browseServicesServer ?? throw new System.ArgumentNullException(nameof(browseServicesServer));
        }

        #endregion

        #region Abstract implementation

        protected override string FormCaption => "Fulfilments";

        protected override bool ShowCode => false;

        protected override bool CopyNameToSheet => true;

        protected override IList<CodeAndNameDTO> GetData() => _browseServicesServer.GetFulfilments();

        #endregion
    }
}
