/*
 * Browse parameters that add a settable IPOPBrowseServices instance to the shared base browse
 * parameters.
 */
using Prilelia.Excelerator.Types.Browse;
using Prilelia.Sage200.Finance.Types;

namespace Prilelia.Excelerator.Sage200.Types.Browse
{
    public interface IPOPBrowseServiceParams : IBrowseServiceBaseParams, IBrowseExceleratorBaseParams
    {
        IPOPBrowseServices POPBrowseServices { get; set; }
    }
}
