/*
 * A base for code-and-name browses whose window is sized from the primary screen instead of fixed
 * numbers: 40% of the working area's width by 50% of its height.
 */
using Prilelia.Excelerator.UI.ViewModels;
using Prilelia.Excelerator.Types.Browse;


using System;
using System.Windows.Forms;

namespace Prilelia.Excelerator.Sage200.Browses
{
    public abstract class SmallCodeAndNameItemsBrowseBase : CodeAndNameItemsBrowseNew
    {
        protected SmallCodeAndNameItemsBrowseBase(IBrowseExceleratorBaseParams browseExceleratorBaseParams) : base(browseExceleratorBaseParams)
        {
        }

        protected override void CreateBrowseForm()
        {
            // The base runs first so that BrowseForm exists before its size overrides are set.
            base.CreateBrowseForm();
            // Example: a 1920 by 1040 working area gives Math.Round(768.0) = 768 wide and
            // Math.Round(520.0) = 520 high.
            base.BrowseForm.OverrideWidth = (int)Math.Round(Screen.PrimaryScreen.WorkingArea.Width * 0.4);
            base.BrowseForm.OverrideHeight = (int)Math.Round(Screen.PrimaryScreen.WorkingArea.Height * 0.5);
        }
    }
}
