/*
 * Resolves the plugin folders. The customisation and runnable subfolders are each computed once
 * from the base path and then reused.
 */
using System;
using System.IO;
using Prilelia.API.Types;
using Prilelia.API.Types.Interfaces;
using Prilelia.Excelerator.Types.Configuration;

namespace Prilelia.Excelerator
{
    public class PluginsPath : IPluginsPath
    {
        private string _customisationPath;
        private IExConfiguration _exConfiguration;
        private string _runnablePluginPath;

        public PluginsPath(IExConfiguration exConfiguration)
        {
            Ensure.IsNotNull("exConfiguration", exConfiguration);

            _exConfiguration = exConfiguration;
        }

        public string GetCustomisationPluginPath()
        {
            // The path is cached after the first call, so later changes to the configured plugin
            // path are not picked up by this instance.
            if (_customisationPath != null)
            {
                return _customisationPath;
            }

            _customisationPath = Path.Combine(GetPath(), "Customisations");
            return _customisationPath;
        }

        public string GetRunnablePluginPath()
        {
            if (_runnablePluginPath != null)
            {
                return _runnablePluginPath;
            }

            _runnablePluginPath = Path.Combine(GetPath(), "Runnable");
            return _runnablePluginPath;
        }

        /// <summary>
        /// A blank or whitespace PluginPath falls back to a fixed subfolder of the current user's
        /// application-data folder. The configuration is read on each call, but only until both
        /// subfolders are cached.
        /// </summary>
        private string GetPath()
        {
            var settings = _exConfiguration.GetExceleratorSettings();
            if (!string.IsNullOrWhiteSpace(settings.PluginPath))
            {
                return settings.PluginPath;
            }
            else
            {
                return Path.Combine(
                    Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData),
                    "Prilelia\\Plugins");
            }
        }
    }
}
