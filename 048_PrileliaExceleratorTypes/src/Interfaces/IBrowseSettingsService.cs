using Prilelia.DTO.Base.Interfaces;

namespace Prilelia.Excelerator.Types.Interfaces
{
    /// <summary>
    /// The settings service that stores each browse's own settings (columns, filters).
    /// </summary>
    public interface IBrowseSettingsService : ISettingsService
    {
    }
}
