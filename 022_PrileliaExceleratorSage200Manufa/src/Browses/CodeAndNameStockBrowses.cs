/*
 * Defines three code-and-name lookup browses for manufacturing stock fields. Each holds an
 * IManufacturingAPI and gives the base browse a fixed caption plus the list from one API call. The
 * API is required at construction, and GetData queries it again on every call.
 */
using Prilelia.Excelerator.Sage200.Browses;
using System.Collections.Generic;
using Prilelia.Excelerator.Types.Browse;
using Prilelia.Sage200.Finance.Types.Stock;
using System;
using Prilelia.DTO.Base;

namespace Prilelia.Excelerator.Sage200.Manufacturing.Browses
{
    public class ComponentReplenishments : CodeAndNameItemsBrowseNew
    {
        /// <summary>
        /// This is the injected API that GetData reads from; it is never null once the object is
        /// built, because the constructor rejects a null value.
        /// </summary>
        private readonly IManufacturingAPI _stockAPI;

        public ComponentReplenishments(IManufacturingAPI stockAPI, IBrowseExceleratorBaseParams browseExceleratorBaseParams) : base(browseExceleratorBaseParams)
        {
            _stockAPI = stockAPI ?? throw new ArgumentNullException("stockAPI");
        }
    
        protected override string FormCaption 
        {
            get { return "Component Replenishments"; }
        }
        /// <summary>
        /// Returns the API's list as it comes, with no caching or filtering, so each call goes back
        /// to the API.
        /// </summary>
        protected override IList<CodeAndNameDTO> GetData()
        {
            return _stockAPI.GetComponentReplenishments();
        }
    }

    /// <summary>
    /// Follows the same pattern as ComponentReplenishments, but its rows come from
    /// GetRecommendationLocations.
    /// </summary>
    public class RecommendationLocations : CodeAndNameItemsBrowseNew
    {
        private readonly IManufacturingAPI _stockAPI;

        public RecommendationLocations(IManufacturingAPI stockAPI, IBrowseExceleratorBaseParams browseExceleratorBaseParams) : base(browseExceleratorBaseParams)
        {
            _stockAPI = stockAPI ?? throw new ArgumentNullException("stockAPI");
        }
    
        protected override string FormCaption 
        {
            get { return "Recommendation Locations"; }
        }
        protected override IList<CodeAndNameDTO> GetData()
        {
            return _stockAPI.GetRecommendationLocations();
        }
    }

    /// <summary>
    /// Follows the same pattern again, with rows from GetReplenishmentRules under the caption
    /// "Replenishment Options".
    /// </summary>
    public class ReplenishmentRules : CodeAndNameItemsBrowseNew
    {
        private readonly IManufacturingAPI _stockAPI;

        public ReplenishmentRules(IManufacturingAPI stockAPI, IBrowseExceleratorBaseParams browseExceleratorBaseParams) : base(browseExceleratorBaseParams)
        {
            _stockAPI = stockAPI ?? throw new ArgumentNullException("stockAPI");
        }

        protected override string FormCaption 
        {
            get { return "Replenishment Options"; }
        }
        protected override IList<CodeAndNameDTO> GetData()
        {
            return _stockAPI.GetReplenishmentRules();
        }
    }
}
