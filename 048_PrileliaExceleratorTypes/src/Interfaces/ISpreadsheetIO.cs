using Prilelia.DTO.Base;
using System.Collections.Generic;

namespace Prilelia.Excelerator.Types.Interfaces
{
    /// <summary>
    /// Cells are addressed by range name plus a row index. The events below have start and end
    /// forms for PutValue and ClearRange.
    /// </summary>
    public interface ISpreadsheetIO
    {
        /// <summary>
        /// True when the spreadsheet implementation is able to get a cell's value as any of the
        /// numeric types, respecting cell formatting. When true then the value returned by
        /// <see cref="GetValue"/> will supersede the invariant culture requirement.
        /// </summary>
        bool SupportsGetValueByType { get; set; }

        int ActiveCellInRange(string rangeName);

        /// <summary>
        /// Returns one (row, col) pair per selected cell in the range.
        /// </summary>
        List<(int row, int col)> SelectedCellsInRange(string rangeName);
        List<string> DefinedNameList(bool excludeOrphaned);


        string SheetName { get; }

        bool ValidState();

        bool RangeExistsOnWorkbook(string rangeName);

        void SaveCopyAs(string newFileName);
        int GetRowCount(string rangeName);

        void PutValue(int idx, string rangeName, string stringValue);

        /// <summary>
        /// Dates have their own overload, separate from string values.
        /// </summary>
        void PutValue(int idx, string rangeName, System.DateTime dateValue);

        string GetValue(int idx, string rangeName);
        /// <summary>
        /// Typed read. See SupportsGetValueByType for when the value returned supersedes the
        /// invariant culture requirement.
        /// </summary>
        T GetValue<T>(int idx, string rangeName);


        bool IsFormula(string rangeName);

        void ClearRange(string rangeName);

        void ClearRange(string rangeName, int idx);

        List<string> GetSheetsName();

        /// <summary>
        /// Returns a two-dimensional object array, indexed by row and then column.
        /// </summary>
        object[,] GetRangeValues(string rangeName);

        
        bool IsValidRange(string rangeName);

        object GetActiveRangeValue();

        bool IsActiveSelectionInRange(string rangeName);

        /// <summary>
        /// Returns each selected index paired with its value.
        /// </summary>
        List<(int selectedIdx, object value)> GetSelectionRangeValues(string rangeName, int minSelection);

        (ErrorMessageDTO error, int idx, string rangeName) ValidateRange(string fullRangeName);

        /// <summary>
        /// selects the range.  A range of cells can be selected in the form of e.g. A1:C1
        /// whilst this is a 'selection', the active cell will be the top-left cell in this example A1.
        /// </summary>
        /// <param name="rangeName">the range to select and make active</param>
        /// <returns>the row and column that are active</returns>
        (int rowIdx, string rangeName) SelectRange(string rangeName);

        /// <summary>
        /// Select the specified row, where the row is defined by the top left-most
        /// cell <paramref name="rangeName"/>
        /// </summary>
        /// <param name="rangeName"></param>
        /// <param name="rowNumber"></param>
        void SelectRow(string rangeName, int rowNumber);

        bool IsShortDateFormat(string rangeName, int idx);

        /// <summary>
        /// returns true when any of the cells in <paramref name="fullRangeName1"/> intersect any 
        /// of the cells in <paramref name="fullRangeName2"/>
        /// </summary>
        bool RangesIntersect(string fullRangeName1, string fullRangeName2);

        /// <summary>
        /// Starting and ended events exist for both PutValue and ClearRange. Their delegates take
        /// no arguments.
        /// </summary>
        event OnStartingPutValueEventHandler OnStartingPutValue;
        event OnEndedPutValueEventHandler OnEndedPutValue;


        event OnStartingClearRangeEventHandler OnStartingClearRange;
        event OnEndedClearRangeEventHandler OnEndedClearRange;

        delegate void OnEndedClearRangeEventHandler();
        delegate void OnEndedPutValueEventHandler();
        delegate void OnStartingClearRangeEventHandler();
        delegate void OnStartingPutValueEventHandler();
    }
}
