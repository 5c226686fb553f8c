/*
 * Supplies the per-user paths for ConfigurationBase. The Prilelia\Excelerator folder under local
 * application data holds the local User.config and the local-profile flag file. The same subpath
 * under roaming application data holds the roaming User.config.
 */
using System;

namespace Prilelia.Excelerator.Configuration
{
    /// <summary>
    /// Base configuration of Excelerator.
    /// </summary>
    public abstract class ExBaseConfiguration<TSection> : ConfigurationBase<TSection> where TSection : System.Configuration.ConfigurationSection, new()
    {
        protected virtual string SubPath { get; private set; } = "\\Prilelia\\Excelerator\\";

        protected override string UserConfigBasePath
        {
            get
            {
                // SubPath starts and ends with a backslash, so the result ends with the separator
                // that GetUseLocalFlag's concatenation needs.
                return Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData) + this.SubPath;
            }
        }

        protected virtual string ConfigFileName { get; } = "User.config";

        protected override string UserConfigPath
        {
            get
            {
                return UserConfigBasePath + ConfigFileName;
            }
        }

        protected override string RoamingOptionPath
        {
            get
            {
                return Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) + this.SubPath + this.ConfigFileName;
            }
        }

    }
}
