/*
 * Non-generic form of the metadata-driven browse that fixes the argument type to
 * BrowseGetDataArgs. Each constructor forwards its delegates, params and settings file name
 * unchanged to the generic base. The overloads differ in which data functions they take.
 */
using System;
using System.Collections.Generic;
using Prilelia.DTO.Base.MetaData;
using Prilelia.DTO.Base.Models;
using Prilelia.Excelerator.Types.Browse;
using Prilelia.Excelerator.UI.ViewModels;

namespace Prilelia.Excelerator.UI.BrowseCore
{
    public class BrowseMetadataFeedBased : BrowseMetadataFeedBased<BrowseGetDataArgs>
    {
        /// <summary>
        /// Takes only the data and metadata functions.
        /// </summary>
        public BrowseMetadataFeedBased(Func<BrowseGetDataArgs, List<object>> getDataFunc, Func<List<BrowseMetadata>> metadataFunc, IBrowseExceleratorBaseParams browseExceleratorBaseParams, string settingsFileName) : base(getDataFunc, metadataFunc, browseExceleratorBaseParams, settingsFileName)
        {
        }

        /// <summary>
        /// Adds one selection data function to the data and metadata functions.
        /// </summary>
        public BrowseMetadataFeedBased(
            Func<BrowseGetDataArgs, List<object>> getDataFunc,
            Func<List<BrowseMetadata>> metadataFunc,
            Func<BrowseGetDataArgs, List<Object>> getSelDataFunc,
            IBrowseExceleratorBaseParams browseExceleratorBaseParams,
            string settingsFileName) : base(getDataFunc, metadataFunc, getSelDataFunc, browseExceleratorBaseParams, settingsFileName)
        {

        }

        /// <summary>
        /// Takes separate fast and full selection functions, plus an action that receives the view
        /// model and a start row.
        /// </summary>
        public BrowseMetadataFeedBased(
            Func<BrowseGetDataArgs, List<object>> getDataFunc,
            Func<List<BrowseMetadata>> metadataFunc,
            Func<BrowseGetDataArgs, List<object>> getFastSelDataFunc,
            Func<BrowseGetDataArgs, List<Object>> getAllSelDataFunc,
            Action<BasicBrowseViewModel, int> ifAllMethodToInvoke,
            IBrowseExceleratorBaseParams browseExceleratorBaseParams,
            string settingsFileName) : base(getDataFunc, metadataFunc, getFastSelDataFunc, getAllSelDataFunc, ifAllMethodToInvoke, browseExceleratorBaseParams, settingsFileName)
        {
        }
    }
}
