/*
 * IOptionEntry lets an object enter its options through an IOptionsConfigurationService. The
 * service saves and loads the whole OptionDefinitionList and the file-save options. It reads
 * single values by key as string, int, double, bool or enum, each in one overload without a caller
 * default and one with it.
 */
using Prilelia.Excelerator.Types.Configuration;

namespace Prilelia.Excelerator.Types.Interfaces
{
    public interface IOptionEntry
    {
        bool EnterOptions(IOptionsConfigurationService optionConfigurationService);
    }

    public interface IOptionsConfigurationService
    {
        void SaveOptions(OptionDefinitionList optionList);

        OptionDefinitionList GetAllOptions();

        FileSaveOptionsDTO GetFileSaveOptions();

        void SaveFileSaveOptions(FileSaveOptionsDTO item);

        string GetStringValue(string key);

        string GetStringValue(string key, string defaultVal);

        int GetIntegerValue(string key);

        int GetIntegerValue(string key, int defaultVal);

        double GetDoubleValue(string key);

        double GetDoubleValue(string key, double defaultVal);

        bool GetBooleanValue(string key);

        bool GetBooleanValue(string key, bool defaultVal);

        /// <summary>
        /// The struct constraint admits enums, but it also admits any other value type.
        /// </summary>
        T GetEnumValue<T>(string key) where T : struct;

        T GetEnumValue<T>(string key, T defaultVal) where T : struct;
    }


}
