/*
 * Defines contracts for getting and saving configuration sections of one type, plus an extended
 * form that returns several sections at once.
 */
using Prilelia.Excelerator.Types.Configuration;
using System.Collections.Generic;

namespace Prilelia.Excelerator.Configuration
{
    public interface ICopyFromAble<T>
    {
        void CopyFrom(T source);
    }

    /// <summary>
    /// T must be a ConfigurationSection with a parameterless constructor that can copy its values
    /// from another T.
    /// </summary>
    public interface IUserConfigService<T> where T : System.Configuration.ConfigurationSection, ICopyFromAble<T>, new()
    {
        T GetConfig();
        void SaveConfig(T settings);
    }

    public interface IUserExtendedConfigService<T> : IUserConfigService<T> where T : System.Configuration.ConfigurationSection, ICopyFromAble<T>, new()
    {
        List<T> GetConfigurations();
        List<T> GetConfigurations(List<string> application);
    }
}
