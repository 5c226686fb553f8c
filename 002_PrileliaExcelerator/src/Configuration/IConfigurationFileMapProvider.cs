/*
 * Declares one method that supplies an ExeConfigurationFileMap to locate a configuration file.
 */
using System.Configuration;

namespace Prilelia.Excelerator.Configuration
{
    public interface IConfigurationFileMapProvider
    {
        ExeConfigurationFileMap GetConfigFileMap();
    }
}
