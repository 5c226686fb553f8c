/*
 * Interface for base browse parameters. It adds a settable options configuration service to the
 * shared Excelerator browse parameters.
 */
using Prilelia.Excelerator.Types.Browse;
using Prilelia.Excelerator.Types.Interfaces;

namespace Prilelia.Excelerator.Sage200.Types.Browse
{
    public interface IBrowseServiceBaseParams : IBrowseExceleratorBaseParams, INewBrowseParams
    {
        IOptionsConfigurationService OptionsConfigurationService { get; set; }
    }
}
