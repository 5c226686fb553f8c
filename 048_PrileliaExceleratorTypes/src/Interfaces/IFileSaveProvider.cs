/*
 * Saves to a file according to a FileSaveOptionsDTO and a reference string, and returns a bool
 * result.
 */
using Prilelia.Excelerator.Types.Configuration;
    
namespace Prilelia.Excelerator.Types.Interfaces
{
    public interface IFileSaveProvider
    {
        bool SaveToFile(FileSaveOptionsDTO fileSaveOptionsDTO, string reference);
    }
}
