/*
 * Configures the shared definitions loader for this add-in: it sets the logger, key paths, module
 * order provider and plugins path, and supplies the file pattern for the definitions.
 */
using Prilelia.API.Types.Interfaces;
using Prilelia.Excelerator.Plugin.Types;
using Prilelia.Excelerator.Shared;

namespace Prilelia.Excelerator.Sage200.Shared
{
    /// <summary>
    /// The module definitions of the Sage 200 add-in: the files Prilelia.Sage200.*.AddinDef.xml
    /// installed beside it.
    /// </summary>
    public class Sage200AssemblyDefinitionsDAO : AssemblyDefinitionsDAOBase<IExClientPlugin, IExClientCustomGroup, ICustomisationStartup>
    {
        /// <summary>
        /// Sets the base properties directly; none of the arguments is checked for null.
        /// </summary>
        public Sage200AssemblyDefinitionsDAO(IKeyPaths keyPaths, IModuleOrderProvider moduleOrderProvider, IPluginsPath pluginsPath)
        {
            Logger = log4net.LogManager.GetLogger("Logger");
            KeyPaths = keyPaths;
            ModuleOrderProvider = moduleOrderProvider;
            PluginsPath = pluginsPath;
        }

        /// <summary>
        /// Wildcard pattern: any module name may stand in the "*" part.
        /// </summary>
        protected override string DefinitionFileFormat => "Prilelia.Sage200.*.AddinDef.xml";
    }
}
