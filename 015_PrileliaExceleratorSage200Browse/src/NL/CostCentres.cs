/*
 * Cost centre browse built on the shared code-and-name service browse: the NL services'
 * GetCostCentres method is passed to the base as its data source, and the form caption is fixed.
 */
using Prilelia.Excelerator.Sage200.Types.Browse;
using Prilelia.Sage200.Finance.Server.Types;
using Prilelia.Sage200.Finance.Types.Browse;

namespace Prilelia.Excelerator.Sage200.Browses.NL
{
    public class CostCentres : ServiceCodeAndNameBrowse
    {
        public CostCentres(INLBrowseServices nlBrowseServices, IBrowseServiceBaseParams browseServiceBaseParams, string settingsFileName)
            : base(nlBrowseServices.GetCostCentres, browseServiceBaseParams, settingsFileName)
        {
        }

        protected override string FormCaption
        {
            get { return "Cost centres"; }
        }
    }
}
