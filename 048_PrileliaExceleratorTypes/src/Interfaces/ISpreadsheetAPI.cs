/*
 * Splits spreadsheet operations in two. ISpreadsheetDesignerAPI covers laying out ranges: adding,
 * selecting, resizing and deleting them, range definition files, and workbook markers.
 * ISpreadsheetAPI adds fast entry, sheet copy, rename, export and creation, range deletion, and
 * settable error handlers. LoadRangeDefinition asks the caller through a callback whether to
 * cancel, or to delete a range that already exists.
 */
using System;
using System.Collections.Generic;
using Prilelia.Excelerator.Types.Configuration;
using Prilelia.Excelerator.Types.Metadata;
using Prilelia.Excelerator.Types.MetaData;
    
namespace Prilelia.Excelerator.Types.Interfaces
{
    public interface ISpreadsheetAPI : ISpreadsheetDesignerAPI
    {
        /// <summary>
        /// Both error handlers are settable delegates, so the caller supplies the reaction to
        /// validation and tooltip errors on a range.
        /// </summary>
        Action RangeAddValidationErrorHandler { get; set; }
        /// <summary>
        /// error code defined in <see cref="ValidationErrorDTO"/>
        /// </summary>
        Action<int> RangeAddTooltipErrorHandler { get; set; }

        bool IsBrowsePresent { get;}
        bool CheckFastEntry { get; }
        void GetEnteredCompany(ref string company);
        bool UndefinedRangeExist(string propertyName);
        string GetUndefinedStringRangeValue(string propertyName, int index);
        void CopySheet(string newSheetName);
        void DeleteRange(string rangeName, ExtendedRangeAttributesDTO extendedAttributes);
        void ExportActiveSheet(string fullPath, EnumFileSaveFormat fileSaveFormat);
        void RenameSheet(string newName);

        /// <summary>
        /// Raised with the entered text. Its handler type, ValueEnteredEventEventHandler, is nested
        /// in this interface.
        /// </summary>
        event ValueEnteredEventEventHandler ValueEnteredEvent;
        
        void StartFastEntry();
        void StopFastEntry();
        void SuspendFastEntry();
        void ResumeFastEntry();
        void ClearCurrentRow();

        List<string> GetUnusedRanges();

        bool IsEditing();

        void DeleteRanges(List<string> deleteRangeNames);

        /// <summary>
        /// The Func receives a worksheet name and returns a bool, which lets the caller decide the
        /// outcome when that worksheet already exists.
        /// </summary>
        bool CreateWorksheet(string afterWorksheet, string worksheetName, Func<string, bool> funcIfWorksheetExists);
        void ShowMessage(string message);
        bool IsRangeSelected();

        delegate void ValueEnteredEventEventHandler(string enteredValue);
    }

    public interface ISpreadsheetDesignerAPI
    {
        int ActiveSheetTotalRows();
        (int idx, string rangeName) SelectRange(PropertyName propertyName);

        /// <summary>
        /// Passing newSize by ref lets the implementation write a different size back to the
        /// caller.
        /// </summary>
        void ResizeDetailRanges(ref int newSize, ExtendedRangeAttributesDTO extendedAttributes);

        bool SaveToRangeDefinition(string fileName);

        (bool success, string msg) LoadRangeDefinition(string fileName, ExtendedRangeAttributesDTO extendedAttributes, Func<(bool isCancel, bool doDeleteIfRangeExists)> confirmIfRangeExists);
        void UpdateRangeVersion();

        bool IsMarkerAdded(string component);

        RangeDetailsDTO AddSelectedRangeToSpreadsheet(ExcelMetaDataField excelRangeMetaData, int rowsToAdd, ExtendedRangeAttributesDTO defaultExtendedAttributes);
        void FocusToNextCell(RangeDetailsDTO addedRange);

        void AddMarkerToWorkbook(string marker);

        void DeleteMarkerFromWorkbook(string marker);

        /// <summary>
        /// Passed by ref, so the implementation may replace the caller's PropertyName.
        /// </summary>
        void DeleteRangeFromSpreadsheet(ref PropertyName propertyName, ExtendedRangeAttributesDTO extendedAttributes);
    }
}
