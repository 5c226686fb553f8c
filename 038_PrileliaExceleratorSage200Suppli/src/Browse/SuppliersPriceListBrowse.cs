/*
 * A supplier picker for the supplier price list that hands the purchase ledger's supplier query
 * and supplier metadata to the SuppliersBrowse base. The same query both lists the suppliers and
 * fetches the rows the user picks. Multi-selection is off by default, and start options appear
 * only when the view model allows multi-selection. When a row is picked, the DTO's account
 * reference and name ranges are filled from the supplier schema's reference and name fields.
 */
#region using directives

using System.Collections.Generic;

using Prilelia.Excelerator.Sage200.Browses;
using Prilelia.Excelerator.Sage200.Types.Browse;
using Prilelia.Excelerator.Types.MetaData;
using Prilelia.Sage200.Finance.Server.Types.BrowseSchema;
using Prilelia.Sage200.Finance.Server.Types.PriceList;

#endregion

namespace Prilelia.Excelerator.Sage200.SupplierPriceList.Browse
{
    /// <inheritdoc />
    /// <summary>
    /// The Browse Window 
    /// </summary>
    public class SuppliersPriceListBrowse : SuppliersBrowse
    {
        #region Attributes & Constructors

        /// <summary>
        /// Lists the purchase ledger's suppliers; the same call fetches the rows picked.
        /// </summary>
        public SuppliersPriceListBrowse(IPLBrowseServiceParams plBrowseServiceParams, string settingsFileName)
            : base(plBrowseServiceParams.PLBrowseServices.SuppliersByFieldsAsObjects, plBrowseServiceParams.PLBrowseServices.GetSupplierMetadata,
                plBrowseServiceParams.PLBrowseServices.SuppliersByFieldsAsObjects, plBrowseServiceParams, settingsFileName)
        {
        }

        #region Protected Functions

        /// <inheritdoc />
        protected override void InitialiseViewModel()
        {
            // Runs first, because the next line reads IsMultiSelectionAllowed from the view model
            // that the base sets up.
            base.InitialiseViewModel();
            // Start options are shown only when multi-selection is allowed and are hidden
            // otherwise.
            ViewModel.ShowStartOptions = ViewModel.IsMultiSelectionAllowed;
        }

        #endregion

        #endregion

        #region Read-only Properties

        /// <inheritdoc />
        protected override bool DefaultMultiSelection => false;

        /// <summary>
        /// This browse always returns true here, overriding the base class's value.
        /// </summary>
        protected override bool RemoveOnSelected => true;

        /// <inheritdoc />
        protected override Dictionary<string, string> RangesAndFieldsToPopulate =>
            new Dictionary<string, string>
            {
                {
                    ExUtils.GetFullPropertyName((SupplierPriceListDTO x) => x.AccountReference),
                    SupplierSchema.Reference
                },
                {
                    ExUtils.GetFullPropertyName((SupplierPriceListDTO x) => x.Name),
                    SupplierSchema.Name
                }
            };

        #endregion
    }
}
