using Prilelia.Excelerator.Types.Configuration;

namespace Prilelia.Excelerator.UI.ViewModels
{
    /// <summary>
    /// View model of the save confirmation: where and under which name and format the workbook is
    /// saved. Both the path and the name are mandatory.
    /// </summary>
    public class FileSaveConfirmationVM : ValidationViewModel
    {
        private string _filePath;
        private string _fileName;
        private EnumFileSaveFormat _fileSaveFormat;

        public FileSaveConfirmationVM(string filePath, string fileName, EnumFileSaveFormat fileSaveFormat)
        {
            Caption = "Save File";
            OKButtonCaption = "Save";
            FilePath = filePath;
            FileName = fileName;
            FileSaveFormat = fileSaveFormat;
        }

        public string FilePath
        {
            get => _filePath;
            set => SetAndValidateMandatoryString(value, ref _filePath, "You must enter a file path", nameof(FilePath));
        }

        public string FileName
        {
            get => _fileName;
            set => SetAndValidateMandatoryString(value, ref _fileName, "You must enter a file name", nameof(FileName));
        }

        public EnumFileSaveFormat FileSaveFormat
        {
            get => _fileSaveFormat;
            set => SetPropertyValue(value, ref _fileSaveFormat);
        }
    }
}
