/*
 * Code-and-name browse base that only sets the window caption to "Selling Units" and, through
 * CopyNameToSheet, has the chosen name written to the sheet as well as the code.
 */
using Prilelia.Excelerator.Types.Browse;

namespace Prilelia.Excelerator.Sage200.Browses.BaseBrowses
{
    public abstract class BuyingSellingUnitsBaseBrowse : CodeAndNameItemsBrowseNew
    {
        public BuyingSellingUnitsBaseBrowse(IBrowseExceleratorBaseParams browseExceleratorBaseParams) : base(browseExceleratorBaseParams)
        {
        }

        protected override string FormCaption => "Selling Units";
        protected override bool CopyNameToSheet => true;
    }
}
