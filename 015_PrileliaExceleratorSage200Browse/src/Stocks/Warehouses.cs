/*
 * Warehouse browse on the code-and-name base that replaces the base's column setup. It reuses the
 * base's ItemSource creation, once-only flag and column factory, and adds a Code column and a Name
 * column according to ShowCode and ShowDescription.
 */
using Prilelia.DTO.Base;
using Prilelia.Excelerator.Types.Browse;

namespace Prilelia.Excelerator.Sage200.Browses.Stocks
{
    public abstract class Warehouses : CodeAndNameItemsBrowseNew
    {
        public Warehouses(IBrowseExceleratorBaseParams browseServiceBaseParams) : base(browseServiceBaseParams)
        {
        }

        protected override string FormCaption
        {
            get { return "Warehouses"; }
        }

        protected override void ConfigureBrowse()
        {
            SetItemSource();

            // The flag belongs to the base, so if the base has already configured this instance,
            // no columns are added here.
            if (!_isDone)
            {
                if (ShowCode)
                {
                    base.ItemSource.PropertiesToDisplay.Add(this.ColumnFactory.Create(CodeCaption, (System.Linq.Expressions.Expression<System.Func<CodeAndNameDTO, object>>)(x => x.Code)));
                }

                if (ShowDescription)
                {
                    base.ItemSource.PropertiesToDisplay.Add(this.ColumnFactory.Create(DescriptionCaption, (System.Linq.Expressions.Expression<System.Func<CodeAndNameDTO, object>>)(x => x.Name)));
                }

                base.ItemSource.Caption = FormCaption;
                _isDone = true;
            }
        }

    }
}
