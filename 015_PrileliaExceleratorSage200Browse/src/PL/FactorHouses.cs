/*
 * Base for purchase ledger factor house browses that show Name, Post Code and Telephone columns,
 * with Name as the primary column value. ConfigureBrowse first makes sure an item source exists,
 * then adds the columns and caption once.
 */
using System.Linq.Expressions;
using Prilelia.Excelerator.Types.Browse;
using Prilelia.Excelerator.Types.Events;
using Prilelia.Excelerator.UI.BrowseCore;
using Prilelia.Sage200.Finance.Server.Types.PurchaseLedger;

namespace Prilelia.Excelerator.Sage200.Browses.PL
{
    public abstract class FactorHouses : SimpleBrowseBase<FactorHouseDTO>
    {
        /// <summary>
        /// Set after the first configuration, so later calls to ConfigureBrowse do not add the
        /// three columns again.
        /// </summary>
        private bool _isSet;

        /// <summary>
        /// Only a subclass override gives this a value, because the private setter is not called in
        /// this class.
        /// </summary>
        protected virtual string FormCaption { get; private set; }

        public FactorHouses(IBrowseExceleratorBaseParams browseExceleratorBaseParams) : base(browseExceleratorBaseParams)
        {
        }

        protected override void ConfigureBrowse()
        {
            SetItemSource();

            if (_isSet)
                return;

            ItemSource.PropertiesToDisplay.Add(ColumnFactory.Create("Name", x => x.Name));
            ItemSource.PropertiesToDisplay.Add(ColumnFactory.Create("Post Code", x => x.PostCode));
            ItemSource.PropertiesToDisplay.Add(ColumnFactory.Create("Telephone", x => x.Telephone));
            ItemSource.Caption = FormCaption;

            _isSet = true;
        }

        protected virtual void SetItemSource()
        {
            if (ItemSource == null)
                 ItemSource = new ItemSource<FactorHouseDTO>();
        }

        protected override bool SupportsV2FilterAnticipation => true;

        protected override string PrimaryColumnValue(FactorHouseDTO dto) => dto.Name;

    }
}
