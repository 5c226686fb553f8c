/*
 * Edits the save-to-file options in an OK/Cancel dialog. It loads them from the options
 * configuration service when constructed and writes them back when OK runs. The service
 * constructor chains to the parameterless one first, so the two validation delegates and the
 * IsSaveToFile subscription exist before LoadSettings pushes values through the property setters.
 * The path and file-name checks apply only while saving to file is switched on, and switching it
 * off clears their entries from the status list. Each setter except FileSaveFormat asks the OK
 * command to re-query whether it can run.
 */
using Prilelia.Excelerator.Types.Configuration;
using Prilelia.Excelerator.Types.Interfaces;
using Prilelia.Wpf;
using Prilelia.Wpf.Core;
using Prilelia.Wpf.Enums;
using System;

namespace Prilelia.Excelerator.UI.ViewModels
{
    public class FileSaveOptionsVM : ValidationViewModel
    {
        private bool _isSaveToFile;
        private bool _isPromptOnSave;
        private string _filePath;
        private string _fileName;
        private readonly Action _isFilePathValid;
        private readonly Action _isFileFormatValid;
        private readonly IOptionsConfigurationService _optionsConfigurationService;
        private EnumFileSaveFormat _fileSaveFormat;

        /// <summary>
        /// Chaining to this() matters because the setters called by LoadSettings invoke
        /// _isFilePathValid and _isFileFormatValid, which would otherwise still be null.
        /// </summary>
        public FileSaveOptionsVM(IOptionsConfigurationService optionsConfigurationService) : this()
        {
            _optionsConfigurationService = optionsConfigurationService;
            LoadSettings();
            // The OK action ignores its argument and only persists the current values.
            ActionOnOk = _ =>
            {
                SaveSettings();
            };


        }

        public FileSaveOptionsVM()
        {
            Buttons = MessageBoxWindowButtons.OKCancel;

            _isFilePathValid = () =>
            {
                if (IsSaveToFile)
                {
                    ValidateMandatoryString(FilePath, nameof(FilePath), "You must enter a file path");
                }
                else
                {
                    ClearFromStatusList(nameof(FilePath));
                }
            };

            _isFileFormatValid = () =>
            {
                if (IsSaveToFile)
                {
                    ValidateMandatoryString(FileName, nameof(FileName), "You must enter a file format");
                }
                else
                {
                    ClearFromStatusList(nameof(FileName));
                }
            };

            // Both checks re-run when IsSaveToFile changes. A blank path that was accepted while
            // saving was off becomes an error as soon as saving is switched on, and the error is
            // cleared when it is switched off again.
            PropertyChangedSubscription.Create(this, nameof(IsSaveToFile), () =>
            {
                _isFileFormatValid();
                _isFilePathValid();
            });
            Caption = "Save to File Options";
        }

        public bool IsSaveToFile
        {
            get { return _isSaveToFile; }
            set
            {
                SetPropertyValue(value, ref _isSaveToFile, nameof(IsSaveToFile));
                OKCommand.RaiseCanExecuteChanged();
            }
        }

        public bool IsPromptOnSave
        {
            get { return _isPromptOnSave; }
            set
            {
                SetPropertyValue(value, ref _isPromptOnSave, nameof(IsPromptOnSave));
                OKCommand.RaiseCanExecuteChanged();
            }
        }

        public string FilePath
        {
            get { return _filePath; }
            set
            {
                SetPropertyValue(value, ref _filePath, nameof(FilePath));
                _isFilePathValid();
                OKCommand.RaiseCanExecuteChanged();
            }
        }

        public string FileName
        {
            get { return _fileName; }
            set
            {
                SetPropertyValue(value, ref _fileName, nameof(FileName));
                _isFileFormatValid();
                OKCommand.RaiseCanExecuteChanged();
            }
        }

        private void SaveSettings()
        {
            var dto = _optionsConfigurationService.GetFileSaveOptions();
            dto.IsSaveToFile = IsSaveToFile;
            // When saving to file is off, only the flag is written, and the stored path, name
            // format, prompt setting and save format keep whatever the service returned.
            if (IsSaveToFile)
            {
                dto.FilePath = FilePath;
                dto.FileNameFormat = FileName;
                dto.IsPromptOnSave = IsPromptOnSave;
                dto.FileSaveFormat = FileSaveFormat;
            }
            _optionsConfigurationService.SaveFileSaveOptions(dto);
        }

        private void LoadSettings()
        {
            var dto = _optionsConfigurationService.GetFileSaveOptions();
            // IsSaveToFile is set first so that the FilePath and FileName setters validate against
            // the loaded flag rather than the default false.
            IsSaveToFile = dto.IsSaveToFile;
            FilePath = dto.FilePath;
            FileName = dto.FileNameFormat;
            IsPromptOnSave = dto.IsPromptOnSave;
            FileSaveFormat = dto.FileSaveFormat;
        }

        public EnumFileSaveFormat FileSaveFormat
        {
            get { return _fileSaveFormat; }
            set { SetPropertyValue(value, ref _fileSaveFormat, nameof(FileSaveFormat)); }
        }
    }
}
