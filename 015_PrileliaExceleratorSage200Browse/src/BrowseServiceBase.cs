/*
 * Abstract base for browses backed by the Sage 200 browse services server. It takes the server
 * from the params, rejects a null server, and sets a common help page for every derived browse.
 */
using System;
using Prilelia.Excelerator.UI.BrowseCore;
using Prilelia.Excelerator.Sage200.Types.Browse;
using Prilelia.Sage200.Finance.Types.Browse;

namespace Prilelia.Excelerator.Sage200.Browses
{
    public abstract class BrowseServiceBase : BrowseExceleratorBase
    {
        protected readonly IBrowseServicesServer BrowseServicesServer;

        protected BrowseServiceBase(IBrowseServiceParams browseServiceBaseParams, string settingsFileName) : base(browseServiceBaseParams, settingsFileName)
        {
            // Runs after the base constructor, so the base must not need this field during its own
            // construction.
            BrowseServicesServer = browseServiceBaseParams.BrowseServicesServer ??
                                   throw new ArgumentNullException(nameof(BrowseServicesServer));
            // Derived classes share this help page unless they assign their own.
            HelpPage = "https://help.vendor.example/articles/#!sage-200-excelerator-online-help-publication/browse-download-sage-data";
        }
    }


}
