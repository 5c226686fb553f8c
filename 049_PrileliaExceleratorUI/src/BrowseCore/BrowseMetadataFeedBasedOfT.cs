using Prilelia.Excelerator.Types.Browse;
using Prilelia.DTO.Base.Interfaces;
using Prilelia.DTO.Base.MetaData;
using Prilelia.DTO.Base.Models;
using Prilelia.Excelerator.UI.ViewModels;
using Prilelia.Wpf.ViewModels;
using System;
using System.Collections;
using System.Collections.Generic;
using System.Threading.Tasks;

namespace Prilelia.Excelerator.UI.BrowseCore
{
    /// <summary>
    /// Browse fed by delegates: MetadataFunc supplies the columns and GetDataFunc the rows. Each
    /// row is an IList whose first element is the primary column value.
    /// </summary>
    public class BrowseMetadataFeedBased<TDataArgs> : BrowseExceleratorBase
    where TDataArgs : BrowseGetDataArgs, new()
    {
        protected readonly Func<List<BrowseMetadata>> MetadataFunc;

        protected readonly Func<TDataArgs, List<object>> GetDataFunc;
        private readonly Func<BrowseGetDataArgs, List<object>> _getFastSelDataFunc;
        protected Func<BrowseGetDataArgs, List<object>> _getSelectedDataFunc;

        /// <summary>
        /// this function gives the whole of the results on the browse
        /// it is separate from the main function only because forced refresh needs to pull the whole results set down
        /// this may be changed in future, so the getdata function always returns the whole data set
        /// </summary>
        protected readonly Func<BrowseGetDataArgs, List<object>> GetAllSelDataFunc;
        private readonly Action<BasicBrowseViewModel, int> _ifAllMethodToInvoke;
        /// <summary>
        /// this function is the function that determines if we have gone across a linked range, if this is the case
        /// then we will get the whole data set so that we can do formula calls etc. correctly
        /// </summary>
        public Func<bool> AreAllRangesMappedFunc { get; set; }
#pragma warning disable 1591

        #region Constructors

        /// <remarks>
        /// Quick get selected data when in formula cannot check to see if has gone across linked range,
        /// as cannot change range types during formula.
        /// So GetSelectedDataFunc is used until focus leaves the formula to initalise, when it can then check
        /// </remarks>
        public BrowseMetadataFeedBased(
            Func<BrowseGetDataArgs, List<object>> getDataFunc,
            Func<List<BrowseMetadata>> metadataFunc,
            //The fast get select data that is used when we may be in formula
            Func<BrowseGetDataArgs, List<object>> getFastSelDataFunc,
            //when we as sure the linked rnage has been taken into account, we can then get the whole browse, and filter in the browse lists
            Func<BrowseGetDataArgs, List<object>> getAllSelDataFunc,
            Action<BasicBrowseViewModel, int> ifAllMethodToInvoke,
            IBrowseExceleratorBaseParams browseExceleratorBaseParams, string settingsFileName) :
                this(getDataFunc, metadataFunc, browseExceleratorBaseParams, settingsFileName)
        {
            // Both selection delegates may be null. InitialiseViewModel decides which one
            // GetSelectedData uses.
            _getFastSelDataFunc = getFastSelDataFunc;
            GetAllSelDataFunc = getAllSelDataFunc;
            _ifAllMethodToInvoke = ifAllMethodToInvoke;
        }

        /// <remarks>
        /// Quick get selected data when in formula cannot check to see if has gone across linked range,
        /// as cannot change range types during formula.
        /// So GetSelectedDataFunc is used until focus leaves the formula to initalise, when it can then check
        /// </remarks>
        public BrowseMetadataFeedBased(
            Func<TDataArgs, List<object>> getDataFunc,
            Func<List<BrowseMetadata>> metadataFunc,
            //when we as sure the linked rnage has been taken into account, we can then get the whole browse, and filter in the browse lists
            Action<BasicBrowseViewModel, int> ifAllMethodToInvoke,
            IBrowseExceleratorBaseParams browseExceleratorBaseParams, string settingsFileName) :
                this(getDataFunc, metadataFunc, browseExceleratorBaseParams, settingsFileName)
        {
            // This overload leaves both selection delegates null, so selected-data lookups throw
            // unless a subclass assigns _getSelectedDataFunc.
            _ifAllMethodToInvoke = ifAllMethodToInvoke;
        }

        public BrowseMetadataFeedBased(
            Func<TDataArgs, List<object>> getDataFunc,
            Func<List<BrowseMetadata>> metadataFunc,
            IBrowseExceleratorBaseParams browseExceleratorBaseParams,
            string settingsFileName) : base(browseExceleratorBaseParams, settingsFileName)
        {
            // Only the metadata and data delegates are required. Every other delegate is optional.
            MetadataFunc = metadataFunc ?? throw new ArgumentNullException("metadataFunc");
            GetDataFunc = getDataFunc ?? throw new ArgumentNullException("getDataFunc");
            IsDownload = false;
        }

        public BrowseMetadataFeedBased(
            Func<TDataArgs, List<object>> getDataFunc,
            Func<List<BrowseMetadata>> metadataFunc, Func<BrowseGetDataArgs, List<object>> getSelDataFunc,
                        IBrowseExceleratorBaseParams browseExceleratorBaseParams, string settingsFileName)
            : base(browseExceleratorBaseParams, settingsFileName)
        {
            MetadataFunc = metadataFunc ?? throw new ArgumentNullException("metadataFunc");
            GetDataFunc = getDataFunc ?? throw new ArgumentNullException("getDataFunc");
            _getFastSelDataFunc = getSelDataFunc;
            IsDownload = false;
        }

        #endregion Constructors
#pragma warning restore 1591
        protected override bool RemoveOnSelected => true;


        protected override void InitialiseViewModel()
        {
            base.InitialiseViewModel();
            ((PrileliaBaseFormViewModel)ViewModel).Caption = Caption;
            // Reset on every initialisation so the fast delegate is the default when one is
            // supplied; otherwise the current value is kept.
            _getSelectedDataFunc = _getFastSelDataFunc ?? _getSelectedDataFunc;

            //we have now finished everytihng, we want to know if there is a cross range point, if so we want to add in the whole thing 
            DeterminedOnSelectedMethodToInvoke = null;
            // A null AreAllRangesMappedFunc keeps the fast path. When some range is not mapped,
            // the whole result set is fetched and filtered in the browse lists, selected data is
            // always requested, and the all-data callback is registered.
            if (AreAllRangesMappedFunc != null && !AreAllRangesMappedFunc())
            {
                _getSelectedDataFunc = GetAllSelDataFunc ?? _getSelectedDataFunc;
                ViewModel.AlwaysGetSelectedData = true;
                DeterminedOnSelectedMethodToInvoke = _ifAllMethodToInvoke;
            }
        }

        #region Data Extraction

        /// <summary>
        /// Handles the running of GetDataFunc in background thread task
        /// </summary>
        protected override Func<BrowseGetDataArgs, Task<List<object>>> GetSourceData => args =>
            Task.Run(() => GetDataFunc((TDataArgs)args));

        /// <summary>
        /// Assumes every row is an IList with at least one element. A null first element throws.
        /// </summary>
        protected override string PrimaryColumnValue(object dto) => ((IList)dto)[0].ToString();

        #endregion

        /// <summary>
        /// Metadata functions must be running in background Task
        /// </summary>
        protected override Task<List<BrowseMetadata>> InternalGetAvailableFields(BrowseServiceArgs serviceArgs) =>
            Task.Run(() => MetadataFunc());
        /// <summary>
        /// The null check runs inside the task, so a missing delegate surfaces as a faulted task
        /// rather than at the call.
        /// </summary>
        protected override Func<BrowseGetDataArgs, Task<List<object>>> GetSelectedDataFunc => (args) => Task.Run(() =>
        {
            if (_getSelectedDataFunc == null)
            {
                throw new Exception("GetselectDataFunc is nothing");
            }
            return _getSelectedDataFunc(args);
        });
    }
}
