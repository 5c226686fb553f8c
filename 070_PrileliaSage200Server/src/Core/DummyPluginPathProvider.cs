/*
 * Implements IPluginsPath with the customisation and runnable plugin paths both returning the same
 * fixed, hard-coded directory.
 */
using Prilelia.API.Types.Interfaces;

namespace Prilelia.Sage200.Server.Core
{
    public class DummyPluginPathProvider : IPluginsPath
    {
        public string GetCustomisationPluginPath()
        {
            return @"C:\DummyPathPath";
        }

        public string GetRunnablePluginPath()
        {
            return @"C:\DummyPathPath";
        }
    }
}
