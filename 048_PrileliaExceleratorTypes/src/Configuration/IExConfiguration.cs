/*
 * Puts reading and saving spreadsheet input/output settings in their own provider.
 * IExConfiguration extends it with get and save pairs for the general settings and the designer's
 * range attributes, a module definition load path, and SaveApplicationSettings, which also takes
 * range attributes.
 */
using Prilelia.Excelerator.Types.Interfaces;

namespace Prilelia.Excelerator.Types.Configuration
{
    public interface ISpreadsheetIOConfigurationProvider
    {
        ISpreadsheetIOConfiguration GetSpreadsheetIOSettings();
        void SaveSpreadsheetIOSettings(ISpreadsheetIOConfiguration exRangeAttributes);
   }

    public interface IExConfiguration : ISpreadsheetIOConfigurationProvider
    {
        ExceleratorSettingsDTO GetExceleratorSettings();

        void SaveExceleratorSettings(ExceleratorSettingsDTO exSettings);

        ExtendedRangeAttributesDTO GetDesignerSettings();

        void SaveDesignerSettings(ExtendedRangeAttributesDTO exRangeAttributes);


        string GetModuleDefinitionLoadPath();

        void SaveApplicationSettings(ExtendedRangeAttributesDTO exRangeAttributes);
    }
}
