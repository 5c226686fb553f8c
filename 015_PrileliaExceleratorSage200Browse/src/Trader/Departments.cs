/*
 * Generic form of the NL departments browse: closing it over a TraderDTO type gives each trader
 * type its own class to register, while all behaviour is inherited unchanged.
 */
using Prilelia.Excelerator.Sage200.Types.Browse;
using Prilelia.Sage200.Finance.Server.Types;
using Prilelia.Sage200.Finance.Types.Browse;

namespace Prilelia.Excelerator.Sage200.Browses.Trader
{
    public class Departments<TDTO> : Prilelia.Excelerator.Sage200.Browses.NL.Departments where TDTO : TraderDTO
    {
        public Departments(INLBrowseServices nlBrowseServices, IBrowseServiceBaseParams browseServiceBaseParams, string settingsFileName) : base(nlBrowseServices, browseServiceBaseParams, settingsFileName)
        {
        }  
    }
}
