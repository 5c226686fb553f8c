/*
 * Bundles the services a browse constructor needs into one object passed as
 * IBrowseExceleratorBaseParams. The four constructor arguments are checked for null, while
 * ProductState and CacheManager stay unset until assigned. The public setters let any of them be
 * replaced later without those checks.
 */
using Prilelia.DTO.Base;
using Prilelia.DTO.Base.Interfaces;
using Prilelia.Excelerator.Types.Browse;
using Prilelia.Excelerator.Types.Interfaces;
using System;
using Autofac.Events;

namespace Prilelia.Excelerator.UI.BrowseCore
{
    public class BrowseExceleratorBaseParams : IBrowseExceleratorBaseParams
    {
        public BrowseExceleratorBaseParams(IBrowseSettingsService browseSettingsService, ISpreadsheetIOAPI spreadsheetIoapi,
            IReadonlyRangeGroupStatusCache rangeGroupStatusCache, IEventPublisher eventPublisher)
        {
            BrowseSettingsService = browseSettingsService ?? throw new ArgumentNullException(nameof(browseSettingsService));
            SpreadsheetIOAPI = spreadsheetIoapi ?? throw new ArgumentNullException(nameof(spreadsheetIoapi));
            RangeGroupStatusCache = rangeGroupStatusCache ?? throw new ArgumentNullException(nameof(rangeGroupStatusCache));
             EventPublisher = eventPublisher ?? throw new ArgumentNullException(nameof(eventPublisher));
        }

        public IBrowseSettingsService BrowseSettingsService { get; set; }
        public ISpreadsheetIOAPI SpreadsheetIOAPI { get; set; }
        public IReadonlyRangeGroupStatusCache RangeGroupStatusCache { get; set; }
        public IEventPublisher EventPublisher { get; set; }

        /// <summary>
        /// Not set by the constructor, so these are null unless a caller assigns them.
        /// </summary>
        public IProductState ProductState { get; set; }
        public ICacheManager CacheManager { get; set; }
    }
}
