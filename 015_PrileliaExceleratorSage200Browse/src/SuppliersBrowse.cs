/*
 * A metadata-driven browse of supplier accounts. It has four constructors with different sets of
 * data, selection and metadata delegates, and each passes them straight to the base. It changes
 * the base only in a few places: the view model builds ActiveBrowseGetDataArgs carrying the
 * ShowInactive flag, the caption is set to "Suppliers...", four supplier fields are always
 * required, a preferred column order is given, and the selected rows stay in the list.
 */
using Prilelia.DTO.Base.Models;
using Prilelia.Excelerator.Types.Browse;
using Prilelia.Excelerator.UI.BrowseCore;
using Prilelia.Sage200.Finance.Server.Types;

using Prilelia.Sage200.Finance.Types.Browse;
using Prilelia.Sage200.Types.Browse;
using BrowseSchema = Prilelia.Sage200.Finance.Server.Types.BrowseSchema;


using System;
using System.Collections.Generic;

namespace Prilelia.Excelerator.Sage200.Browses
{
    public class SuppliersBrowse : BrowseMetadataFeedBased<BrowseGetDataArgs>
    {


        /// <summary>
        /// Full overload: separate fast-selection and all-selection fetchers, plus an action for
        /// the view model and an index.
        /// </summary>
        public SuppliersBrowse(Func<BrowseGetDataArgs, List<Object>> getDataFunc,
                                       Func<List<DTO.Base.MetaData.BrowseMetadata>> metadataFunc,
                                       Func<BrowseGetDataArgs, List<Object>> getFastSelDataFunc,
                                       Func<BrowseGetDataArgs, List<Object>> getAllSelDataFunc,
                                       Action<UI.ViewModels.BasicBrowseViewModel, int> ifAllMethodToInvoke,
                                       IBrowseExceleratorBaseParams browseExceleratorBaseParams,
                                       string settingsFileName)
                                            : base(getDataFunc, metadataFunc, getFastSelDataFunc, getAllSelDataFunc, ifAllMethodToInvoke, browseExceleratorBaseParams, settingsFileName)
        { }

        /// <summary>
        /// Overload without selection fetchers, keeping only the view-model action.
        /// </summary>
        public SuppliersBrowse(Func<BrowseGetDataArgs, List<Object>> getDataFunc,
                               Func<List<DTO.Base.MetaData.BrowseMetadata>> metadataFunc,
                               Action<UI.ViewModels.BasicBrowseViewModel, int> ifAllMethodToInvoke,
                               IBrowseExceleratorBaseParams browseExceleratorBaseParams,
                               string settingsFileName)
                                    : base(getDataFunc, metadataFunc, ifAllMethodToInvoke, browseExceleratorBaseParams, settingsFileName)
        { }

        /// <summary>
        /// Overload with a single selection fetcher and no view-model action.
        /// </summary>
        public SuppliersBrowse(Func<BrowseGetDataArgs, List<Object>> getDataFunc,
                                      Func<List<DTO.Base.MetaData.BrowseMetadata>> metadataFunc,
                                      Func<BrowseGetDataArgs, List<Object>> getSelDataFunc,
                                      IBrowseExceleratorBaseParams browseExceleratorBaseParams,
                                      string settingsFileName)
                                           : base(getDataFunc, metadataFunc, getSelDataFunc, browseExceleratorBaseParams, settingsFileName)
        { }

        /// <summary>
        /// Minimal overload: only the data and metadata delegates, the parameters and the settings
        /// file name.
        /// </summary>
        public SuppliersBrowse(Func<BrowseGetDataArgs, List<Object>> getDataFunc,
                                       Func<List<DTO.Base.MetaData.BrowseMetadata>> metadataFunc,
                                       IBrowseExceleratorBaseParams browseExceleratorBaseParams,
                                       string settingsFileName)
                                             : base(getDataFunc, metadataFunc, browseExceleratorBaseParams, settingsFileName)
        { }


        /// <summary>
        /// The lambda in InitialiseViewModel reads this when it runs, not when it is created, so
        /// changing it later affects the next data request.
        /// </summary>
        public bool ShowInactive { get; set; }


        protected override void InitialiseViewModel()
        {
            // Calls the base first so that ViewModel exists before its factory and caption are
            // replaced.
            base.InitialiseViewModel();
            // Every data request now carries ShowInactive and the list of fields asked for, in
            // place of the base's argument object.
            base.ViewModel.CreateBrowseDataArgs= (List<string> justFields) => { return new ActiveBrowseGetDataArgs(ShowInactive, justFields); };
            base.ViewModel.Caption = "Suppliers...";
            
        }

        protected override List<string> MandatoryFields
        {
            get
            {
                // Extends the base's required fields rather than replacing them, so any field the
                // base requires still applies; AccountBalance is named by a literal string, not a
                // schema constant.
                List<string> mandatory = base.MandatoryFields;
                mandatory.AddRange(new[] { BrowseSchema.SupplierSchema.Reference, BrowseSchema.SupplierSchema.Name, BrowseSchema.SupplierSchema.ShortName, "AccountBalance" });
                return mandatory;
            }
        }
        protected override IDictionary<string, int> SetDefaultFields(IEnumerable<DTO.Base.MetaData.BrowseMetadata> allFields)
        {
            // Ranks 1 to 10 give the default column order, starting with reference, name and short
            // name; the base helper turns this and allFields into the returned field-to-position
            // map.
            Dictionary<string, int> prefferedOrder = new Dictionary<string, int>
            {
                {BrowseSchema.SupplierSchema.Reference,1},
                {BrowseSchema.SupplierSchema.Name,2},
                {BrowseSchema.SupplierSchema.ShortName,3},
                {"AddressLine1",4},
                {"AddressLine2",5},
                {"AddressLine3",6},
                {"AddressLine4",7},
                {"PostCode",8},
                {"AccountIsOnHold",9},
                {"CurrencySymbol",10}
            };


            return base.SetDefaultFieldsToList(allFields, prefferedOrder);

        }

        /// <summary>
        /// Selected suppliers stay in the list instead of being removed.
        /// </summary>
        protected override bool RemoveOnSelected => false;
    }
}
