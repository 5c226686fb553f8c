/*
 * Describes how a result is saved to a file: whether to save, whether to prompt, the target path,
 * the file name format, the template path and the output format.
 */
namespace Prilelia.Excelerator.Types.Configuration
{
    public class FileSaveOptionsDTO
    {
        /// <summary>
        /// Leaves both flags false, the strings null, and FileSaveFormat at Excel, the enum's 0
        /// value.
        /// </summary>
        public FileSaveOptionsDTO()
        {
            
        }

        public FileSaveOptionsDTO(bool isSaveToFile, bool isPromptOnSave, string filePath, string fileNameFormat, string templatePath, EnumFileSaveFormat fileSaveFormat)
        {
            IsSaveToFile = isSaveToFile;
            IsPromptOnSave = isPromptOnSave;
            FilePath = filePath;
            FileNameFormat = fileNameFormat;
            TemplatePath = templatePath;
            FileSaveFormat = fileSaveFormat;
        }

        public bool IsSaveToFile { get; set; }
        public bool IsPromptOnSave { get; set; }
        public string FilePath { get; set; }
        public string FileNameFormat { get; set; }
        public string TemplatePath { get; set; }

        public EnumFileSaveFormat FileSaveFormat { get; set; }
    }
}
