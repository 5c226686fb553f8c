/*
 * Implements spreadsheet reads, writes, clears and selection queries over Excel named ranges
 * through COM interop, leaving the choice of workbook and worksheet to subclasses through two
 * abstract properties. Most public methods first resolve a defined name to its cells via
 * GetExcelRange, then address cells by 1-based index within that range, so indexes and returned
 * offsets count from the range's first row rather than from sheet row 1. Writes switch Excel
 * events off while they run and back on afterwards, and writes and clears silently skip locked
 * cells on a protected sheet. Several queries turn failures into false, -1 or null instead of
 * throwing.
 */
using Prilelia.DTO.Base;
using Prilelia.Excelerator.Types.Exceptions;
using Prilelia.Excelerator.Types.Interfaces;
using Microsoft.Office.Interop.Excel;
using Microsoft.VisualBasic.CompilerServices;
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;
using static Microsoft.VisualBasic.Strings;

namespace Prilelia.Excelerator.Excel
{
    public abstract class ExcelSpreadsheetIOBase : ISpreadsheetIO
    {
        /// <summary>
        /// Keyed by range name through RangeCacheList; adding a second entry with the same name
        /// throws ArgumentException.
        /// </summary>
        private RangeCacheList _keepRanges = new RangeCacheList();

        /// <summary>
        /// Holds the range most recently resolved by GetExcelRange; each lookup replaces it.
        /// </summary>
        private Microsoft.Office.Interop.Excel.Range _keepRange;

        private Microsoft.Office.Interop.Excel.Application __currentApplication;

        /// <summary>
        /// The synchronized accessors lock on this instance for each get and set; the value is
        /// assigned only in the constructor.
        /// </summary>
        private Microsoft.Office.Interop.Excel.Application _currentApplication
        {
            [MethodImpl(MethodImplOptions.Synchronized)]
            get
            {
                return this.__currentApplication;
            }
            [MethodImpl(MethodImplOptions.Synchronized)]
            set
            {
                this.__currentApplication = value;
            }
        }

        protected Microsoft.Office.Interop.Excel.Application CurrentApplication
        {
            get
            {
                return _currentApplication;
            }
        }

        /// <summary>
        /// Most operations below reach Excel through these two properties, so a subclass decides
        /// whether they follow the user's active sheet or a fixed one.
        /// </summary>
        protected abstract Microsoft.Office.Interop.Excel.Workbook Workbook { get; }
        protected abstract Microsoft.Office.Interop.Excel.Worksheet Worksheet { get; }

        protected ExcelSpreadsheetIOBase(Microsoft.Office.Interop.Excel.Application application)
        {
            _currentApplication = application ?? throw new ArgumentNullException(nameof(application));
        }

        public event ISpreadsheetIO.OnEndedPutValueEventHandler OnEndedPutValue;
        public event ISpreadsheetIO.OnStartingClearRangeEventHandler OnStartingClearRange;
        public event ISpreadsheetIO.OnEndedClearRangeEventHandler OnEndedClearRange;
        public event ISpreadsheetIO.OnStartingPutValueEventHandler OnStartingPutValue;
        
        public bool SupportsGetValueByType { get; set; }

        public string SheetName
        {
            get
            {
                return Worksheet.Name;
            }
        }
        
        /// <summary>
        /// Resolves through the worksheet's Range lookup, which accepts a defined name or an A1
        /// address such as "B2:B10"; any exception, including an unknown name, gives false.
        /// </summary>
        public bool RangeExistsOnWorkbook(string rangeName)
        {
            try
            {
                Worksheet.get_Range(rangeName, Type.Missing);
            }
            catch (Exception)
            {
                return false;
            }
            return true;
        }

        public void SaveCopyAs(string newFileName)
        {
            // Alerts are switched off so the save does not block on an overwrite prompt. They are
            // restored even if the save throws.
            CurrentApplication.DisplayAlerts = false;
            try
            {
                Workbook.SaveCopyAs(newFileName);
            }
            finally
            {
                CurrentApplication.DisplayAlerts = true;
            }
        }

        /// <summary>
        /// Reading Worksheet can itself throw, as CurrentExcelSpreadsheetIO does when no workbook
        /// is active, so that case also reports false.
        /// </summary>
        public bool ValidState()
        {
            try
            {
                return !(Worksheet == null);
            }
            catch (Exception)
            {
                return false;
            }
        }
        /// <summary>
        /// Gets the rows in entire range
        /// </summary>
        /// <param name="rangeName">Excel defined name </param>
        public int GetRowCount(string rangeName)
        {
            Microsoft.Office.Interop.Excel.Range rng = GetExcelRange(rangeName);
            // Counts rows of the whole range, so a name over $C$4:$C$13 gives 10.
            return rng.Rows.Count;
        }


        private Microsoft.Office.Interop.Excel.Range GetExcelRange(string rangeName)
        {
            // Looks the name up in the workbook's Names collection and takes the cells it refers
            // to; an unknown name raises a COMException, which ValidateRange relies on catching.
            _keepRange = Workbook.Names.Item(rangeName, Type.Missing, Type.Missing).RefersToRange;
            return _keepRange;
        }
        
        public void PutValue(int idx, string rangeName, string stringValue)
        {
            // Events stay off during the write so workbook event handlers do not react to it; the
            // finally turns them back on, also after the early return for a locked cell.
            CurrentApplication.EnableEvents = false;
            try
            {
                Microsoft.Office.Interop.Excel.Range rng = GetExcelRange(rangeName);

                // On a protected sheet a locked target cell is left unchanged and no error is
                // raised.
                if (Worksheet.ProtectContents && Convert.ToBoolean((rng.Cells[idx, Type.Missing] as Microsoft.Office.Interop.Excel.Range).Locked))
                {
                    return;
                }

                // Cells[idx, Type.Missing] addresses by index within the range, so for a
                // single-column range idx 3 is the third cell down. A number with leading zeros
                // (a journal or reference number) goes into a text cell, where Excel keeps its zeros.
                if (stringValue.Length > 1 && stringValue[0] == '0' && ulong.TryParse(stringValue, System.Globalization.NumberStyles.None, null, out _))
                    (rng.Cells[idx, Type.Missing] as Microsoft.Office.Interop.Excel.Range).NumberFormat = "@";
                // For "007" the cell is switched to text first and keeps both zeros; "0", "0.5"
                // and "-07" fail one of the checks and are written without changing the format.
                rng.Cells[idx, Type.Missing] = stringValue;
            }
            finally
            {
                CurrentApplication.EnableEvents = true;
            }
        }

        public void PutValue(int idx, string rangeName, DateTime dateValue)
        {
            // Same lock check and event handling as the string overload, without the leading-zero
            // text step.
            CurrentApplication.EnableEvents = false;
            try
            {
                Microsoft.Office.Interop.Excel.Range rng = GetExcelRange(rangeName);

                if (Worksheet.ProtectContents && Convert.ToBoolean((rng.Cells[idx, Type.Missing] as Microsoft.Office.Interop.Excel.Range).Locked))
                {
                    return;
                }

                rng.Cells[idx, Type.Missing] = dateValue;
            }
            finally
            {
                CurrentApplication.EnableEvents = true;
            }
        }

        public string GetValue(int idx, string rangeName)
        {   
           // idx is 1-based within the range: for a name over $B$5:$B$20, idx 1 reads B5 and idx
           // 16 reads B20.
           Microsoft.Office.Interop.Excel.Range rng1 = (Microsoft.Office.Interop.Excel.Range)GetExcelRange(rangeName).Cells[idx, Type.Missing];
           // An empty cell yields an empty string; any other value, such as a number or date, is
           // converted with ToString and trimmed.
           if ((rng1.Value) == null)
                return "";
            return rng1.Value.ToString().Trim();
        }

        public T GetValue<T>(int idx, string rangeName)
        {
            throw new NotImplementedException("GetValue (of T)");
        }

        public bool IsFormula(string rangeName)
        {
            Microsoft.Office.Interop.Excel.Range rng = GetExcelRange(rangeName);
            // Items run across each row, then down, so items 1 to Cells.Count cover every cell.
            int cellCount = rng.Cells.Count;
            // Returns on the first cell whose formula text begins with "="; constant cells report
            // their value as formula text, so cells holding 12 or abc do not count.
            for (int k = 1; k <= cellCount; k++)
            {
                string formula = Conversions.ToString((rng[k, Type.Missing] as Microsoft.Office.Interop.Excel.Range).Formula);
                if (!string.IsNullOrEmpty(formula.Trim()))
                {
                    if (Left(formula, 1) == "=")
                        return true;
                }
            }
            return false;
        }
        
        public void ClearRange(string rangeName)
        {
            Microsoft.Office.Interop.Excel.Range rng = GetExcelRange(rangeName);
            InternalClearRange(rng);
        }

        private void InternalClearRange(Microsoft.Office.Interop.Excel.Range rng)
        {
            try
            {
                // On a protected sheet the range is skipped when it is locked or when Locked comes
                // back as DBNull, which happens when its cells differ.
                if (Worksheet.ProtectContents && (rng.Locked is DBNull || Convert.ToBoolean(rng.Locked)))
                {
                    return;
                }

                object hasFormula = rng.HasFormula;
                // HasFormula is DBNull when only some cells hold formulas, so a range with any
                // formula cell is left untouched.
                if (hasFormula is DBNull || Convert.ToBoolean(hasFormula))                    //Cant clear formula cells
                    return;

                // The start and end events fire only when contents are actually cleared, never for
                // ranges skipped above.
                OnStartingClearRange?.Invoke();

                // For a merged cell the whole merge area is cleared, so clearing one cell of a
                // merged block empties the block.
                bool mergedCell = Convert.ToBoolean(rng.MergeCells);
                if (mergedCell)
                    rng.MergeArea.ClearContents();
                else
                    rng.ClearContents();

                OnEndedClearRange?.Invoke();
            }
            finally
            {
                CurrentApplication.EnableEvents = true;
            }
        }

        public void ClearRange(string rangeName, int idx)
        {
            Microsoft.Office.Interop.Excel.Range rng = GetExcelRange(rangeName);

            // The indexer picks the idx-th cell of the range, so only that one cell goes through
            // the lock, formula and merge checks.
            InternalClearRange((Microsoft.Office.Interop.Excel.Range)rng[idx, Type.Missing]);
        }

        /// <summary>
        /// Gets the entire list of defined names in the Excel sheet, optionally excluding out orphaned names.
        /// </summary>
        /// <param name="excludeOrphaned">Whether to exclude orphaned names (#REF!) or no.</param>
        /// <returns>List of names.</returns>
        public List<string> DefinedNameList(bool excludeOrphaned)
        {
            List<string> temporaryValue = new List<string>();
            // Names come from the application's collection rather than from this instance's
            // Workbook property.
            foreach (Microsoft.Office.Interop.Excel.Name defName in CurrentApplication.Names)
            {
                // With excludeOrphaned false every name is kept; with true only names whose
                // RefersTo text equals that exact string are dropped.
                if (!excludeOrphaned || defName.RefersTo.ToString() != "=#REF!#REF!")
                {
                    temporaryValue.Add(defName.Name);
                }
            }
            return temporaryValue;
        }

        public int ActiveCellInRange(string rangeName)
        {
            try
            {
                Microsoft.Office.Interop.Excel.Range activeCel = CurrentApplication.ActiveCell;
                Microsoft.Office.Interop.Excel.Range rng = GetExcelRange(rangeName);
                if (CurrentApplication.Intersect(rng, activeCel) != null)
                {
                    // Gives the active cell's row within the range: range starting at row 5 and
                    // active cell in row 7 give 3.
                    return (activeCel.Row - rng.Row) + 1;
                }
            }
            catch (Exception)
            {
                // Any COM failure, such as an unknown name or no active cell, reads as -1, the
                // same as an active cell outside the range.
                return -1;
            }

            return -1;
        }

        public List<(int row, int col)> SelectedCellsInRange(string rangeName)
        {
            try
            {
                Microsoft.Office.Interop.Excel.Range selectedRows = (Microsoft.Office.Interop.Excel.Range)CurrentApplication.Selection;

                Microsoft.Office.Interop.Excel.Range rng = GetExcelRange(rangeName);

                var returnList = new List<(int rowNum, int numOfRows)>();

                // Each selected area becomes a pair of its first row within the range and its row
                // count; range rows 5 to 20 and area rows 8 to 10 give (4, 3), and areas outside
                // the range add nothing.
                foreach (Microsoft.Office.Interop.Excel.Range row in selectedRows.Areas)
                {
                    var foundRange = CurrentApplication.Intersect(rng, row);
                    if (foundRange != null)
                    {
                        var overlap = foundRange as Microsoft.Office.Interop.Excel.Range;
                        if (overlap != null)
                        {
                            // The offset uses the overlap's top row, matching the count of the
                            // overlap's rows.
                            var firstRowOffset = (overlap.Row - rng.Row) + 1;
                            returnList.Add((firstRowOffset, overlap.Rows.Count));
                        }
                    }
                }
                return returnList;
            }
            catch (Exception)
            {
            }

            // Failures are swallowed and reported as null, whereas a selection with no overlap
            // gives an empty list.
            return null;
        }
 
        public List<string> GetSheetsName()
        {
            List<string> sheetNames = new List<string>();
            // Reads the worksheets of this instance's workbook; chart sheets are not listed.
            foreach (Worksheet item in Workbook.Worksheets)
            {
                sheetNames.Add(item.Name);
            }
            return sheetNames;
        }

        public object[,] GetRangeValues(string rangeName)
        {
            // A single-cell range returns a scalar, not an array, so it is wrapped in a 1-based
            // one-by-one array.
            object value = GetExcelRange(rangeName).Value;
            if (value is object[,] values)
                return values;
            object[,] single = (object[,])Array.CreateInstance(typeof(object), new[] { 1, 1 }, new[] { 1, 1 });
            single[1, 1] = value;
            return single;
        }

        public bool IsValidRange(string rangeName)
        {
            try
            {
                // Valid only when the text is a defined name in the workbook that resolves to
                // cells and yields an address; a plain A1 address that is not a defined name gives
                // false.
                string temporaryValue = Workbook.Names.Item(rangeName, Type.Missing, Type.Missing).RefersToRange.get_Address(Type.Missing, Type.Missing, XlReferenceStyle.xlA1);
            }
            catch (Exception)
            {
                return false;
            }

            return true;
        }

        public object GetActiveRangeValue()
        {
            try
            {
                return CurrentApplication.ActiveCell.Value;
            }
            catch (Exception ex)
            {
                // Any failure reading the active cell is rethrown as ExceleratorException with the
                // original as inner exception.
                throw new ExceleratorException("Cannot get current selected active cell value", ex);
            }
        }

        public bool IsActiveSelectionInRange(string rangeName)
        {

            Microsoft.Office.Interop.Excel.Range selectedRows = (Microsoft.Office.Interop.Excel.Range)CurrentApplication.Selection;
            Microsoft.Office.Interop.Excel.Range rng = GetExcelRange(rangeName);

            // A single block spanning more than one column is rejected by throwing; multi-area
            // selections skip this check.
            if (selectedRows.Areas.Count == 1 && selectedRows.Columns.Count != 1)
            {
                throw new Exception("Multiple columns selection are not allowed");
            }

            object retVal = null;
            if (selectedRows.Areas.Count == 1)
            {
                retVal = CurrentApplication.Intersect(rng, selectedRows);
                // A single block must lie wholly inside the range by rows: selecting rows 3 to 6
                // against a range starting at row 5 overlaps two of four rows, so the result is
                // false.
                if (retVal != null && retVal is Microsoft.Office.Interop.Excel.Range && (retVal as Microsoft.Office.Interop.Excel.Range).Rows.Count != selectedRows.Rows.Count)
                {
                    return false;
                }
            }
            else if (selectedRows.Areas.Count > 1)
            {
                // Every area of a Ctrl-click selection must touch the range; the loop stops at the
                // first that misses, leaving retVal null.
                foreach (Microsoft.Office.Interop.Excel.Range area in selectedRows.Areas)
                {
                    retVal = CurrentApplication.Intersect(rng, area);
                    if (retVal == null)
                    {
                        break;
                    }
                }
            }
            return retVal != null;
        }

        public List<(int selectedIdx, object value)> GetSelectionRangeValues(string rangeName, int minSelection)
        {
            try
            {
                // Exceptions from this check, such as the multi-column rejection, are caught below
                // and become null.
                if (!IsActiveSelectionInRange(rangeName))
                {
                    return null;
                }

                Microsoft.Office.Interop.Excel.Range selectedRows = (Microsoft.Office.Interop.Excel.Range)CurrentApplication.Selection;
                Microsoft.Office.Interop.Excel.Range rng = GetExcelRange(rangeName);

                List<(int row, object value)> rowList = new List<(int row, object value)>();
                 
                // A single block shorter than minSelection rows adds nothing, so the list comes
                // back empty rather than null.
                if (selectedRows.Areas.Count == 1 && selectedRows.Rows.Count >= minSelection)
                {
                    var value = selectedRows.Value;
                    // A multi-cell block's Value is a 2-D array, so cells are read one by one with
                    // their row offsets in the range; a single cell gives a scalar, kept only when
                    // not blank and stored as a string.
                    if (value is Array && ((Array)value).Rank == 2)    //More than one row
                    {
                        foreach (Microsoft.Office.Interop.Excel.Range row in selectedRows.Cells)
                        {
                            rowList.Add((row.Row - rng.Row + 1, row.Value));
                        }
                    }
                    else if (value != null && !string.IsNullOrWhiteSpace(value.ToString()))
                    {
                        rowList.Add((selectedRows.Row - rng.Row + 1, value.ToString()));
                    }
                }
                else if (selectedRows.Areas.Count > 1)
                {
                    //ctrl clicks
                    foreach (Microsoft.Office.Interop.Excel.Range area in selectedRows.Areas)
                    {
                        // Each area adds one entry keyed by its top row; its Value is a scalar for
                        // one cell or an array for a larger area.
                        rowList.Add((area.Row - rng.Row + 1, area.Value));
                    }
                }

                if (selectedRows.Columns.Count != 1)
                {
                    // This throw is caught just below, so the caller sees null rather than an
                    // exception.
                    throw new Exception("Multiple columns selection are not allowed");
                }

                return rowList;
            }
            catch (Exception)
            {
            }
            return null;
        }

        public (ErrorMessageDTO error, int idx, string rangeName) ValidateRange(string fullRangeName)
        {
            Microsoft.Office.Interop.Excel.Range rng = null;
            try
            {
                // Only a COMException from the lookup becomes an error result; other exceptions
                // pass to the caller.
                rng = GetExcelRange(fullRangeName);
            }
            catch (COMException ex)
            {
                return (new ErrorMessageDTO("range_invalid", "Range " + fullRangeName + " error " + ex.Message), 0, "");
            }

            if (rng.Columns.Count > 1)
            {
                return (new ErrorMessageDTO("range_invalid_columns", "Range " + fullRangeName + " has more than one column"), 0, "");
            }

            // On success the error is null, idx carries the row count and rangeName the A1
            // address, for example (null, 10, "$B$2:$B$11").
            return (null, rng.Rows.Count, rng.get_Address(Type.Missing, Type.Missing, XlReferenceStyle.xlA1));
        }

        public (int rowIdx, string rangeName) SelectRange(string rangeName)
        {
            Microsoft.Office.Interop.Excel.Range rng = GetExcelRange(rangeName);
            // Selects the range in Excel and returns the same row count and address pair that
            // ValidateRange gives on success.
            rng.Select();
            return (rng.Rows.Count, rng.get_Address(Type.Missing, Type.Missing, XlReferenceStyle.xlA1));
        }

        public void SelectRow(string rangeName, int rowNumber)
        {
            Microsoft.Office.Interop.Excel.Range rng = GetExcelRange(rangeName);
            Microsoft.Office.Interop.Excel.Range rng2 = rng[rowNumber, Type.Missing] as Microsoft.Office.Interop.Excel.Range;
            // rowNumber counts within the range, and the whole sheet row holding that cell is
            // selected across all columns.
            rng2.EntireRow.Select();
        }

        /// <summary>
        /// Check during valid loop for a date if it is using a valid short date format
        /// </summary>
        /// <param name="idx">Relative row in range</param>
        public bool IsShortDateFormat(string rangeName, int idx)
        {
            Microsoft.Office.Interop.Excel.Range rng = GetExcelRange(rangeName);
            // The as cast gives null when NumberFormat is not a string, which is reported as
            // false.
            string numberFormat = (rng.Cells[idx, Type.Missing] as Microsoft.Office.Interop.Excel.Range).NumberFormat as string;
            if (numberFormat != null)
            {
                // Only these four exact format strings count as short dates; any other, such as
                // "yyyy-mm-dd" or one with a time part, gives false.
                switch (numberFormat)
                {
                    case "mm/dd/yyyy":
                    case "m/d/yyyy":
                    case "d/m/yyyy":
                    case "dd/mm/yyyy":
                        return true;
                }
            }

            return false;
        }

        public bool RangesIntersect(string fullRangeName1, string fullRangeName2)
        {
            Microsoft.Office.Interop.Excel.Range rng1 = GetExcelRange(fullRangeName1);
            Microsoft.Office.Interop.Excel.Range rng2 = GetExcelRange(fullRangeName2);

            // Both names are resolved before the try, so a failing lookup throws to the caller;
            // only a COMException from Intersect becomes false.
            if (rng1 == null || rng2 == null)
            {
                return false;
            }

            try
            {
                return CurrentApplication.Intersect(rng1, rng2) != null;
            }
            catch (COMException)
            {
                return false;
            }
        }

        /// <summary>
        /// Pairs a range name with its resolved Range so the two can be stored together in
        /// RangeCacheList.
        /// </summary>
        private class RangeLocation
        {
            public string RangeName { get; set; }

            public Microsoft.Office.Interop.Excel.Range Range { get; set; }
        }

        private class RangeCacheList : KeyedCollection<string, RangeLocation>
        {
            /// <summary>
            /// The collection indexes entries by RangeName using the default string comparer, so
            /// lookups are case-sensitive.
            /// </summary>
            protected override string GetKeyForItem(RangeLocation item)
            {
                return item.RangeName;
            }
        }


    }
}
