/*
 * Abstract stock browse that lays out five stock columns, enables multi-selection and takes its
 * caption from FormCaption, with the stock code as each row's key.
 */
using Prilelia.DTO.Base;
using Prilelia.Excelerator.Types.Browse;
using Prilelia.Excelerator.UI.BrowseCore;
using Prilelia.Sage200.Finance.Server.Types.Stock;

namespace Prilelia.Excelerator.Sage200.Browses.Stocks
{
    public abstract class Stocks : SimpleBrowseBase<StockBrowseDTO>
    {
        protected Stocks(IBrowseExceleratorBaseParams browseExceleratorBaseParams) : base(browseExceleratorBaseParams)
        {
        }

        protected virtual string FormCaption { get; private set; }

        protected override void ConfigureBrowse()
        {
            // Unlike the expression-based columns in the other browses, these name their
            // properties as strings, so renaming a StockBrowseDTO property is not caught at
            // compile time.
            base.ItemSource.PropertiesToDisplay.Add(new ColumnDetails("Stock Code", "Code"));
            base.ItemSource.PropertiesToDisplay.Add(new ColumnDetails("Name", "Name"));
            base.ItemSource.PropertiesToDisplay.Add(new ColumnDetails("Product Group", "ProductGroupCode"));
            base.ItemSource.PropertiesToDisplay.Add(new ColumnDetails("Default Warehouse", "DefaultWarehouse"));
            base.ItemSource.PropertiesToDisplay.Add(new ColumnDetails("Total Free Stock", "FreeStock"));
            this.IsMultiSelectionAllowed = true;
            // Null unless a subclass overrides FormCaption, because the private setter is never
            // assigned here.
            base.ItemSource.Caption = FormCaption;
        }

        protected override bool SupportsV2FilterAnticipation => true;

        protected override string PrimaryColumnValue(StockBrowseDTO dto)
        {
            return dto.Code;
        }
    }
}
