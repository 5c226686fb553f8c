/*
 * Builds a file name from the save options, lets the user change the folder, name and format in a
 * confirmation form when IsPromptOnSave is set, and then writes the sheet through the injected
 * export delegate. Before exporting it replaces characters that are not allowed in file names,
 * adds an extension when there is none, and creates the folder. The method returns false only when
 * the form is cancelled. Otherwise it publishes an information event and returns true.
 */
using System;
using System.IO;
using Autofac.Events;
using Prilelia.DTO.Base;
using Prilelia.Excelerator.Types.Configuration;
using Prilelia.Excelerator.Types.Events;
using Prilelia.Excelerator.Types.Interfaces;
using Prilelia.Excelerator.UI;
using Prilelia.Excelerator.UI.Views;

namespace Prilelia.Excelerator.Sage200.Standard
{
    /// <summary>
    /// Saves a copy of the sheet after a posting, as the module's save-to-file options say: into
    /// FilePath, named by FileNameFormat ({0} the company, {1} the posting's reference, {2} the
    /// date and time), in the format chosen. With IsPromptOnSave the user confirms or changes
    /// the place, name and format first.
    /// </summary>
    public class FileSaveProvider : IFileSaveProvider
    {
        /// <summary>
        /// Called once per save, so the file name uses the company name current at save time, not
        /// the one at construction.
        /// </summary>
        private readonly Func<string> _companyName;
        private readonly Action<string, EnumFileSaveFormat> _exportActiveSheet;
        private readonly IEventPublisher _eventPublisher;
        private readonly IProductState _productState;

        public FileSaveProvider(Func<string> companyName, Action<string, EnumFileSaveFormat> exportActiveSheet, IEventPublisher eventPublisher, IProductState productState)
        {
            _companyName = companyName ?? throw new ArgumentNullException(nameof(companyName));
            _exportActiveSheet = exportActiveSheet ?? throw new ArgumentNullException(nameof(exportActiveSheet));
            // The publisher may be null; publishing is then skipped by the null-conditional call
            // below.
            _eventPublisher = eventPublisher;
            _productState = productState;
        }

        public bool SaveToFile(FileSaveOptionsDTO fileSaveOptionsDTO, string reference)
        {
            var filePath = fileSaveOptionsDTO.FilePath;
            // A null format falls back to "{1}", the reference alone; e.g. "{0}_{1}" with company
            // "Acme" and reference "TR01" gives "Acme_TR01", and {2} is a 14-digit yyyyMMddHHmmss
            // stamp.
            var fileName = string.Format(fileSaveOptionsDTO.FileNameFormat ?? "{1}", _companyName(), reference, DateTime.Now.ToString("yyyyMMddHHmmss"));
            var fileSaveFormat = fileSaveOptionsDTO.FileSaveFormat;
            if (fileSaveOptionsDTO.IsPromptOnSave)
            {
                var form = new SaveFileConfirmationForm(filePath, fileName, fileSaveFormat);
                ExceleratorUI.SetCurrentOwnerHwnd(form, _productState);
                var answer = form.ShowForm();
                // A cancelled form stops here, before any file is written or any event is
                // published.
                if (!answer.OK)
                {
                    return false;
                }
                (filePath, fileName, fileSaveFormat) = (answer.Filepath, answer.Filename, answer.FileSaveFormat);
            }
            // Runs after the form, so names typed by the user are cleaned too; e.g. reference
            // "A/B" becomes "A_B".
            foreach (var invalid in Path.GetInvalidFileNameChars())
            {
                fileName = fileName.Replace(invalid, '_');
            }
            // A null folder yields a path relative to the current directory.
            var fullPath = Path.Combine(filePath ?? string.Empty, fileName);
            // Only a name with no extension gets one: PDF adds ".pdf" and any other format
            // ".xlsx". A name such as "ref.1" already counts as having the extension ".1".
            if (string.IsNullOrEmpty(Path.GetExtension(fullPath)))
            {
                fullPath += fileSaveFormat == EnumFileSaveFormat.PDF ? ".pdf" : ".xlsx";
            }
            // GetFullPath turns a relative path into an absolute one, so GetDirectoryName has a
            // folder to return; CreateDirectory does nothing when the folder already exists.
            Directory.CreateDirectory(Path.GetDirectoryName(Path.GetFullPath(fullPath)));
            _exportActiveSheet(fullPath, fileSaveFormat);
            _eventPublisher?.Publish(new InformationEvent("The sheet is saved as " + fullPath, null));
            return true;
        }
    }
}
