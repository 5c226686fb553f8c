using log4net;
using Prilelia.API.Types.Interfaces;

namespace Prilelia.Excelerator.Shared
{
    /// <summary>
    /// Reads the module definitions of a product: the definition files in the configuration
    /// folder, in the user's order, with their plugin menu items.
    /// </summary>
    public interface IAssemblyDefinitionsDAO
    {
        ILog Logger { get; set; }
        IKeyPaths KeyPaths { get; set; }
        IModuleOrderProvider ModuleOrderProvider { get; set; }
        IPluginsPath PluginsPath { get; set; }

        ModuleDefinitionList GetData();
    }
}
