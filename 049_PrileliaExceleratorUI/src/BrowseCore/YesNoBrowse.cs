/*
 * Browse offering two fixed entries, code "Y" named "Yes" and code "N" named "No", with its own
 * caption and two column headings. Loading, selection and writing of the chosen value come from
 * the base class.
 */
using Prilelia.DTO.Base;
using Prilelia.Excelerator.Types.Browse;
using Prilelia.Excelerator.Types.Interfaces;
using Microsoft.VisualBasic.CompilerServices;

namespace Prilelia.Excelerator.UI.BrowseCore
{
    public class YesNoBrowse : AdvBrowseKeyValue, Sage200.Types.Browse.IYesNoBrowse
    {

        public YesNoBrowse(IBrowseExceleratorBaseParams browseExceleratorBaseParams) : base(browseExceleratorBaseParams)
        {
        }

        protected override void AddValues()
        {
            this.ValueList.Add(new CodeAndNameDTO("Y", "Yes"));
            this.ValueList.Add(new CodeAndNameDTO("N", "No"));
        }

        protected override string BrowseCaption
        {
            get { return "Select Y or N";  }
        }

        protected override string FirstColumnHeading
        {
            get { return "Y or N"; }
        }

        protected override string SecondColumnHeading
        {
            get { return "Description"; }
        }
    }
}
