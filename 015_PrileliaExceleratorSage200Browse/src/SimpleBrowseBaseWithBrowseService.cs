using Prilelia.Excelerator.Sage200.Types.Browse;
using Prilelia.Excelerator.Types.Browse;
using Prilelia.Excelerator.Types.Interfaces;
using Prilelia.Excelerator.UI.BrowseCore;
using Prilelia.Sage200.Finance.Types.Browse;


namespace Prilelia.Excelerator.Sage200.Browses
{
    /// <summary>
    /// This class extends the basic SimpleBrowseBase by offering a IBrowseServicesServer instance
    /// which can be used by extending classes to get code and name values using get methods on IBrowseServicesServer.
    /// </summary>
    public abstract class SimpleBrowseBaseWithBrowseService<T> : SimpleBrowseBase<T>
    {
        /// <summary>
        /// May be null, because the constructor copies the service without checking it; derived
        /// classes that need it must check it themselves.
        /// </summary>
        protected IBrowseServicesServer BrowseServicesServer;

        public SimpleBrowseBaseWithBrowseService(IBrowseServiceParams browseServiceParams) 
            : base(browseServiceParams)
        {
            BrowseServicesServer = browseServiceParams.BrowseServicesServer;
        }



    }
}
