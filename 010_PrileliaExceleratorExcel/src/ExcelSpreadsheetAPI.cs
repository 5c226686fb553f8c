/*
 * Connects the spreadsheet API to Excel interop. It listens to the application's sheet-activate,
 * sheet-change and workbook-activate events, and it keeps workbook names that tie metadata
 * properties to cell ranges, using a sheet prefix followed by "__" for multi-tab names. Ranges are
 * taken from the current selection, then formatted and given validation and tooltips. They can be
 * resized, deleted, copied or renamed along with their sheet, and saved to or loaded from an XML
 * range-definition file. Several operations end with OnResetRangeStatus so the cached range group
 * status is rebuilt from the current names. Custom document properties hold YES/NO workbook
 * markers.
 */
using Autofac.Events;

using Microsoft.CSharp.RuntimeBinder;
using Microsoft.Office.Interop.Excel;
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;

using Microsoft.Office.Core;

using Prilelia.API.Types.MetaData;
using Prilelia.DTO.Base;
using Prilelia.Excelerator.Core;
using Prilelia.Excelerator.Exceptions;
using Prilelia.Excelerator.Types.Configuration;
using Prilelia.Excelerator.Types.MetaData;
using Prilelia.Excelerator.Types.Metadata;
using Prilelia.Excelerator.Types.Ranges;

using System;
using System.Collections.Generic;
using System.Drawing;
using System.IO;
using System.Linq;
using System.Linq.Expressions;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

using Constants = Microsoft.Office.Interop.Excel.Constants;

namespace Prilelia.Excelerator.Excel
{
  public partial class ExcelSpreadsheetAPI : SpreadsheetAPIBase
  {
    /// <summary>
    /// Throws on a null application before subscribing, so the three handlers are only attached to
    /// a real instance. Replacing CurrentApplication later does not move these subscriptions to the
    /// new object.
    /// </summary>
    public ExcelSpreadsheetAPI(Application application, SpreadsheetIOAPI spreadsheetIoapi, IEventPublisher eventPublisher) : base(spreadsheetIoapi, eventPublisher)
    {
      _currentApplication = application ?? throw new ArgumentNullException(nameof(application));
      _currentApplication.SheetActivate += _currentApplication_SheetActivate;
      _currentApplication.SheetChange += CurrentApplicationSheetChange;
      _currentApplication.WorkbookActivate += _currentApplication_WorkbookActivate;
    }

    private Application __currentApplication;

    /// <summary>
    /// Synchronized accessors lock on this instance, so reads and writes of the application
    /// reference are serialized across threads. Calls made on the returned COM object are not
    /// covered by that lock.
    /// </summary>
    private Application _currentApplication
    {
      [MethodImpl(MethodImplOptions.Synchronized)]
      get
      {
        return __currentApplication;
      }
      [MethodImpl(MethodImplOptions.Synchronized)]
      set
      {
        __currentApplication = value;
      }
    }
    /// <summary>
    /// Clears the fast-entry flag without saving it, so the matching ResumeFastEntry restores
    /// whatever _resumeFastEntry held from the last SuspendFastEntry.
    /// </summary>
    public void StartBulkProcessingEventRaised(object sender, EventArgs e)
    {
      StopFastEntry();
    }
    public void EndBulkProcessingEventRaised(object sender, EventArgs e)
    {
      ResumeFastEntry();
    }
    public Application CurrentApplication
    {
      get
      {
        return _currentApplication;
      }
      set
      {
        _currentApplication = value;
      }
    }

    /// <summary>
    /// Looked up through the IO helper on every access, so it always follows the workbook that is
    /// active at that moment.
    /// </summary>
    public Workbook ActiveWrkBook
    {
      get
      {
        return CurrentExcelSpreadsheetIO.GetActiveWorkbook(CurrentApplication);
      }
    }

    /// <summary>
    /// The cast throws when the active sheet is not a Worksheet, for example a chart sheet.
    /// </summary>
    public Worksheet ActiveWrkSheet
    {
      get
      {
        return (Worksheet)ActiveWrkBook.ActiveSheet;
      }

    }

    /// <summary>
    /// Acts only on names whose RefersToRange throws, which are names that no longer resolve to a
    /// range. For each such name it looks for the first metadata range name that is a proper suffix
    /// of it. If none matches, the name is left alone. An unprefixed name goes through
    /// CorrectRangeName. A prefixed name is reworked when no sheet is known or its prefix differs
    /// from the sheet's multi-tab prefix.
    /// </summary>
    protected override void CorrectRangeNames()
    {
      Range rng = null;
      // ToList takes a snapshot, so names can be renamed or deleted inside the loop without
      // disturbing the enumeration.
      foreach (Name nm in CurrentApplication.Names.Cast<Name>().ToList())
      {
        try
        {
          rng = nm.RefersToRange;
        }
        catch (Exception)
        {
          // InStr is 1-based and returns 0 when "__" is absent, which selects the unprefixed
          // branch below. For example, "Sheet1__Amount" gives 7.
          short nameDelimiterPosition = (short)Strings.InStr(nm.Name, "__", CompareMethod.Binary);
          string oldName = string.Empty;
          foreach (var metadata in ExcelMetadata())
          {
            // The length check requires a proper suffix. "Sheet1__Amount" matches "Amount", but a
            // name equal to "Amount" does not. The first matching metadata entry in iteration
            // order wins.
            if (nm.Name.Length > metadata.RangeName.Length && nm.Name.EndsWith(metadata.RangeName))
            {
              oldName = metadata.RangeName;
              break;
            }
          }
          Worksheet xls = null;
          // Wraps CorrectRangeName for the unprefixed case, passing the full name as both the
          // short name and the old name. A true result lets the caller move on to the next name.
          bool localCorrectRangeName()
          {
            var shortName = nm.Name;
            var nmName = nm.Name;
            var corrected = CorrectRangeName(ref xls, ref shortName, ref nmName);
            if (!corrected)
            {
              nm.Name = shortName;
              nm.Name = nmName;
            }
            return corrected;
          }
          if (!ReferenceEquals(rng, null))
          {
            // A known sheet is needed for CorrectRangeName to build a multi-tab name. With xls
            // null, the name is only deleted.
            xls = (Worksheet)rng.Parent;
          }
          if (!string.IsNullOrEmpty(oldName))
          {
            if (nameDelimiterPosition == 0)
            {
              if (localCorrectRangeName())
                continue;
            }
            else
            {
              // Strips the matched metadata suffix to leave the prefix as written. For example,
              // "Sheet1__Amount" minus "Amount" leaves "Sheet1__", which is then compared with the
              // sheet's multi-tab prefix.
              string actualsheetName = nm.Name.Substring(0, nm.Name.Length - oldName.Length);
              Worksheet parent = rng?.Parent as Worksheet;
              // If xls is null, the second operand is not evaluated. A non-null xls means rng was
              // non-null, so parent is the same sheet and not null here.
              if (ReferenceEquals(xls, null) || (actualsheetName ?? "") != (ExcelRangeNames.MultiTabSheetPrefix(Conversions.ToString(parent.Name)) ?? ""))
              {
                var nmName = nm.Name;
                // Here the metadata range name is the short name and the full name is the old one.
                // With a sheet, the target is the multi-tab name built from the sheet name and the
                // metadata name.
                if (!CorrectRangeName(ref xls, ref oldName, ref nmName))
                {
                  nm.Name = nmName;
                }
              }
            }
          }
        }
      }
    }

    /// <summary>
    /// Builds the expected multi-tab name from the sheet and the short name. If it differs from the
    /// old name, the old name's range (when a sheet is known) receives the new name and the old
    /// name is deleted. With no sheet the new name is "", which differs from any non-empty old
    /// name, so the old name is only deleted. Any exception also deletes the old name. Both of
    /// those paths return true; false means the name already matched.
    /// </summary>
    private bool CorrectRangeName(ref Worksheet xls, ref string sShortName, ref string sOldName)
    {
      Range rng = null;
      try
      {
        if (!ReferenceEquals(xls, null))
        {
          rng = xls.get_Range(sOldName);
        }
        var newName = !ReferenceEquals(xls, null) ? ExcelRangeNames.RangeNameMultiTab(xls.Name, sShortName) : "";
        if ((newName ?? "") != (sOldName ?? ""))
        {
          if (!ReferenceEquals(rng, null))
          {
            rng.Name = newName;
          }
          if (!ReferenceEquals(xls, null))
          {
            // xls.Parent is the sheet's workbook, so FindName searches that workbook's Names for
            // an exact, case-sensitive match.
            FindName(xls.Parent, sOldName).Delete();
          }
          else
          {
            CurrentApplication.Names.Item(sOldName).Delete();
          }
          return true;
        }
      }
      catch (Exception)
      {
        CurrentApplication.Names.Item(sOldName).Delete();
        return true;
      }
      return false;
    }

    /// <summary>
    /// Reads cell 1 of the range mapped to the company property. Returns empty when no workbook
    /// name for it exists.
    /// </summary>
    public override void GetEnteredCompany(ref string company)
    {
      company = UndefinedRangeExist(".sage_company") ? GetUndefinedStringRangeValue(".sage_company", 1) : string.Empty;
    }

    /// <summary>
    /// Sheet and workbook activation both reset the cached range status, so the status follows the
    /// names of the newly active sheet.
    /// </summary>
    private void _currentApplication_SheetActivate(object Sh)
    {
      OnResetRangeStatus();
      RefreshRangeDisplay();
    }

    public override bool CheckFastEntry { get { return _checkFastEntry; } }

    /// <summary>
    /// Fast entry raises each value typed into a cell as a value-entered event until it is
    /// stopped. Suspending keeps the setting for ResumeFastEntry to restore.
    /// </summary>
    public override void StartFastEntry()
    {
      _checkFastEntry = true;
    }

    public override void StopFastEntry()
    {
      _checkFastEntry = false;
    }

    /// <summary>
    /// Saves the current flag before clearing it, so ResumeFastEntry restores the state from before
    /// the suspend. A second suspend without a resume saves false, so the later resume leaves fast
    /// entry off.
    /// </summary>
    public override void SuspendFastEntry()
    {
      _resumeFastEntry = _checkFastEntry;
      _checkFastEntry = false;
    }

    public override void ResumeFastEntry()
    {
      _checkFastEntry = _resumeFastEntry;
    }

    /// <summary>
    /// Set while the change handler runs, so the Select calls and any edits made by event
    /// subscribers do not re-enter fast-entry handling.
    /// </summary>
    public bool IsFastEntry { get; set; }

    /// <summary>
    /// Raises a value-entered event only when fast entry is on, the call is not re-entrant, the
    /// target is a single cell and its value is not blank. During the event the changed cell is
    /// selected and stored in _sheetChangeRange, so subscribers see it as the current cell. If the
    /// event throws, the previous cell is not reselected, but IsFastEntry is still cleared in the
    /// finally block.
    /// </summary>
    protected virtual void CurrentApplicationSheetChange(object Sh, Range target)
    {
      if (!CheckFastEntry) { return; }
      if (ReferenceEquals(target, null) || IsFastEntry) { return; }
      // Multi-cell changes such as pastes or fills are ignored.
      if (target.Columns.Count > 1 || target.Rows.Count > 1) { return; }
      if (string.IsNullOrWhiteSpace(Conversions.ToString(target.Value))) { return; }
      IsFastEntry = true;
      // Captured before target.Select(), so the user's cursor position can be restored after the
      // event.
      var activeCell = CurrentApplication.ActiveCell;
      try
      {
        target.Select();
        _sheetChangeRange = target;
        base.RaiseValueEnteredEvent(Conversions.ToString(target.Value));
        activeCell.Select();
      }
      finally
      {
        IsFastEntry = false;
      }
    }

    private void _currentApplication_WorkbookActivate(Workbook Wb)
    {
      OnResetRangeStatus();
      RefreshRangeDisplay();
    }

    private void RefreshRangeDisplay()
    {
    }

    /// <summary>
    /// Resolves the field's full range name in the active workbook. Names.Item throws when the name
    /// is not defined there.
    /// </summary>
    private Range GetExcelRange(ExcelMetaDataField exRng)
    {
      return (ActiveWrkBook.Names.Item(_rangeNames.FullRangeName(exRng), Type.Missing, Type.Missing)).RefersToRange;
    }

    /// <summary>
    /// Turns a property expression into a PropertyName and resolves it through the metadata lookup
    /// by its full name.
    /// </summary>
    protected Range GetExcelRange<T>(Expression<Func<T, object>> expression)
    {
      var fullPropertyName = ExUtils.GetFullPropertyName(expression);
      return GetExcelRange(ref fullPropertyName);
    }

    protected Range GetExcelRange(ref PropertyName propertyName)
    {
      return GetExcelRange(ExcelMetadata()[propertyName.FullName()]);
    }

    protected Range GetExcelRange(ref string propertyName)
    {
      return GetExcelRange(ExcelMetadata()[propertyName]);
    }

    /// <summary>
    /// Returns false on empty metadata before indexing. Otherwise it looks for an exact,
    /// case-sensitive match among the application's names, treating null as empty.
    /// </summary>
    public override bool UndefinedRangeExist(string propertyName)
    {
      if (ExcelMetadata().Count == 0)
      {
        return false;
      }
      var exRng = ExcelMetadata()[propertyName];
      string fullName = _rangeNames.FullRangeName(exRng);
      return CurrentApplication.Names.Cast<Name>().Any(nm => (nm.Name ?? "") == (fullName ?? ""));
    }

    /// <summary>
    /// index counts the range's cells from 1. A null cell value gives an empty string instead of a
    /// conversion of null.
    /// </summary>
    public override string GetUndefinedStringRangeValue(string propertyName, int index)
    {
      var rng = (Range)GetExcelRange(ref propertyName)[index];
      if (ReferenceEquals(rng.Value, null))
      {
        return string.Empty;
      }
      return Conversions.ToString(rng.Value);
    }

    /// <summary>
    /// The status reset after the copy lets the new sheet's names be picked up.
    /// </summary>
    public override void CopySheet(string newSheetName)
    {

      CopySheet((Worksheet)CurrentApplication.ActiveSheet, newSheetName);
      OnResetRangeStatus();
    }
    /// <summary>
    /// Records each tracked property's range address before copying, because the copy brings the
    /// sheet-scoped names along with it. After the copy, each copied local name built from the
    /// original sheet name is deleted, and a workbook name is added for the same address on the new
    /// sheet. get_Address returns an address without a sheet part, so newSheet.Range maps it onto
    /// the copy.
    /// </summary>
    protected void CopySheet(Worksheet sourceSheet, string newSheetName)
    {
      Dictionary<string, string> dict = new Dictionary<string, string>();
      RangeGroupStatusDTO rangeGroupStat = RangeGroupStatusCache.GetData();
      foreach (var rngStat in rangeGroupStat.StatusList)
      {
        Range localGetExcelRange()
        {
          var propertyName = rngStat.PropertyName;
          var getExcelRangeResult = GetExcelRange(ref propertyName);
          rngStat.PropertyName = propertyName;
          return getExcelRangeResult;
        }
        var metatdata = ExcelMetadata()[rngStat.PropertyName.FullName()];
        // dict is keyed by the metadata range name, so two status entries that share a range name
        // make Add throw.
        dict.Add(metatdata.RangeName, localGetExcelRange().get_Address());
      }
      string orgSheetName = sourceSheet.Name;
      // Copy with After set to the source sheet places the copy right after it, and Excel
      // activates the copy, which the next line relies on.
      sourceSheet.Copy(Type.Missing, sourceSheet);
      Worksheet newSheet = (Worksheet)CurrentApplication.ActiveSheet;
      newSheet.Name = newSheetName;
      foreach (var rngStat in rangeGroupStat.StatusList)
      {
        var metatdata = ExcelMetadata()[rngStat.PropertyName.FullName()];
        try
        {
          // The copied sheet may hold no such local name, so a failed delete is ignored.
          newSheet.Names.Item(ExcelRangeNames.RangeNameMultiTab(orgSheetName, rngStat.PropertyName.FullName())).Delete();
        }
        catch (Exception)
        {
        }
        Range rng = newSheet.Range[dict[metatdata.RangeName]];
        CurrentApplication.ActiveWorkbook.Names.Add(_rangeNames.FullRangeName(metatdata), rng);
      }
    }

    /// <summary>
    /// Deletes every application name that ends with the multi-tab name for sheetName of some
    /// metadata range but is longer than it. If the built name were X, a name "Copy_X" would be
    /// deleted while X itself is kept.
    /// </summary>
    protected virtual void DeleteCopyRanges(string sheetName)
    {
      foreach (Name nm in CurrentApplication.Names.Cast<Name>().ToList())
      {
        try
        {
          Range rng = nm.RefersToRange;
        }
        catch (Exception)
        {
        }
        bool canDelete = false;
        foreach (var metadata in ExcelMetadata())
        {
          string nmName = ExcelRangeNames.RangeNameMultiTab(sheetName, metadata.RangeName);
          if (nm.Name.EndsWith(nmName) & !(nm.Name.Length == nmName.Length))
          {
            canDelete = true;
            break;
          }
        }
        if (canDelete)
        {
          nm.Delete();
        }
      }
    }

    /// <summary>
    /// Names are renamed while the sheet still has its old name, because the current names are
    /// built from wrkSheet.Name. Only after that is the sheet itself renamed.
    /// </summary>
    public override void RenameSheet(string newName)
    {
      RenameNamesForNewSheet((Worksheet)CurrentApplication.ActiveSheet, newName);
      ActiveWrkSheet.Name = newName;
      OnResetRangeStatus();
    }

    /// <summary>
    /// Casting with as gives null for any object that is not a Workbook.
    /// </summary>
    private Name FindName(object wkb, string findName)
    {
      return FindName(wkb as Workbook, findName);
    }
    /// <summary>
    /// Linear, case-sensitive scan that returns null when no name matches exactly.
    /// </summary>
    private Name FindName(Workbook wkb, string findName)
    {
      Name rtnName = null;
      foreach (Name nm in wkb.Names)
      {
        if (nm.Name == findName)
        {
          rtnName = nm;
          break;
        }
      }
      return rtnName;
    }

    /// <summary>
    /// Moves each metadata name from the old sheet prefix to the new one. Missing names are
    /// skipped, and rename failures are swallowed, so one bad entry does not stop the rest.
    /// </summary>
    private void RenameNamesForNewSheet(Worksheet wrkSheet, string newName)
    {
      Workbook wrkBook = wrkSheet.Parent as Workbook;
      foreach (var metaData in ExcelMetadata())
      {
        string currentRangeName = ExcelRangeNames.RangeNameMultiTab(wrkSheet.Name, metaData.RangeName);
        try
        {
          var nm = FindName(wrkBook, currentRangeName);
          if ((object)nm != null)
          {
            try
            {
              nm.Name = ExcelRangeNames.RangeNameMultiTab(newName, metaData.RangeName);
            }
            catch (Exception)
            {
            }
          }
        }
        catch (Exception)
        {
        }
      }
    }

    /// <summary>
    /// CurrentWorksheet returns null when the active sheet is not a Worksheet, and reading Name
    /// then throws.
    /// </summary>
    protected override string SheetName { get { return Conversions.ToString(CurrentWorksheet().Name); } }

    private Worksheet CurrentWorksheet()
    {
      return CurrentApplication.ActiveSheet as Worksheet;
    }

    /// <summary>
    /// Collects each application name that resolves to a range and begins with the checked sheet
    /// name plus "__". For each one it records the bare name, address, number format, first format
    /// condition, colours and alignment, then serializes the list to XML. Names that fail any step
    /// are skipped. A blank file name or a failed save returns false.
    /// </summary>
    public override bool SaveToRangeDefinition(string fileName)
    {
      string currSheetName;
      if (!string.IsNullOrWhiteSpace(fileName))
      {
        RangeDefinitionsDetail rngDetails = new RangeDefinitionsDetail();
        foreach (Name name in CurrentApplication.Names)
        {
          try
          {
            Range rng = name.RefersToRange;
            currSheetName = CheckSheetName();
            int orgSheetNameLength = Strings.Len(currSheetName);
            // The prefix and its "__" separator are compared case-sensitively against the first
            // Len(sheetName) + 2 characters of the name.
            if (Strings.StrComp(Strings.Mid(name.Name, 1, orgSheetNameLength + 2), currSheetName + "__", CompareMethod.Binary) == 0)
            {
              RangeDefinition rd = new RangeDefinition();
              // Mid is 1-based, so starting at Len + 3 skips the prefix and both underscores. For
              // sheet "Data", the name "Data__Amount" gives "Amount".
              rd.Name = Strings.Mid(name.Name, (orgSheetNameLength + 3), Strings.Len(name.Name));
              // Keeps RefersTo from the "!" onward. For example, "=Data!$B$2:$B$9" gives
              // "!$B$2:$B$9". Without a "!", InStr gives 0, Mid rejects a start of 0, and the
              // catch skips the name.
              string singleTabRefersTo = Strings.Mid(name.RefersTo.ToString(), Strings.InStr(1, name.RefersTo.ToString(), "!", CompareMethod.Binary), Strings.Len(name.RefersTo.ToString()));
              rd.ReferTo = singleTabRefersTo;
              rd.Format = Conversions.ToString(rng.NumberFormat);
              // Only the first format condition is saved; FormatConditions is indexed from 1.
              if ((rng.FormatConditions as dynamic).Count > 0)
              {
                FormatCondition fc = rng.FormatConditions[1];
                rd.Formula1 = fc.Formula1;
                rd.Type = (fc.Type as dynamic).ToString();
                // A condition colour equal to 0 is saved as RGB(255, 255, 255) instead.
                if (Conversions.ToBoolean(Operators.ConditionalCompareObjectEqual(fc.Interior.Color, 0, false)))
                {
                  rd.AlterColour = Information.RGB(255, 255, 255);
                }
                else
                {
                  rd.AlterColour = Conversions.ToInteger(fc.Interior.Color);
                }
              }
              if (!ReferenceEquals(rng.Interior, null))
              {
                // The same substitution applies to the range's own fill colour.
                if (Conversions.ToBoolean(Operators.ConditionalCompareObjectEqual(rng.Interior.Color, 0, false)))
                {
                  rd.RangeColour = Information.RGB(255, 255, 255);
                }
                else
                {
                  rd.RangeColour = Conversions.ToInteger(rng.Interior.Color);
                }
              }
              rd.Alignment = Conversions.ToString(rng.HorizontalAlignment);
              rngDetails.RangeDefinitions.Add(rd);
            }
          }
          catch (Exception)
          {
          }
        }
        try
        {
          ObjectXMLSerializer<RangeDefinitionsDetail>.Save(rngDetails, fileName);
          return true;
        }
        catch (Exception)
        {
        }
      }
      return false;
    }

    /// <summary>
    /// With tracked ranges present, the caller is asked first. Declining returns (false, "").
    /// "Replace all" clears the formatting and names for the current sheet, then loads the file.
    /// Otherwise the file is loaded on top of the existing ranges.
    /// </summary>
    public override (bool success, string msg) LoadRangeDefinition(string fileName, ExtendedRangeAttributesDTO extendedAttributes, Func<(bool isCancel, bool doDeleteIfRangeExists)> confirmIfRangeExists)
    {
      // Broken names are repaired before the status check and any replace-all pass reads them.
      CorrectRangeNames();
      if (!string.IsNullOrWhiteSpace(fileName))
      {
        if (RangeGroupStatusCache.GetData().StatusList.Count > 0)
        {
          // Deconstruction is by position: the delegate's first element decides whether to go on,
          // and the second decides whether to replace everything.
          var (confirm, replaceAll) = confirmIfRangeExists();

          if (confirm)
          {
            if (replaceAll)
            {
              foreach (Name nm in ActiveWrkSheet.Application.Names.Cast<Name>().ToList())
              {
                // The text before "__" is taken as the sheet prefix. A name without "__" is
                // skipped before Mid is reached.
                if (Strings.InStr(1, nm.Name, "__", CompareMethod.Binary) > 0 && (CheckSheetName() ?? "") == (Strings.Mid(nm.Name, 1, Strings.InStr(1, nm.Name, "__", CompareMethod.Binary) - (dynamic)1) ?? ""))
                {
                  Range rng = nm.RefersToRange;
                  // These steps undo the number format, conditional format, fill and the four
                  // borders that ReadFromDefFile applies. The top border is not touched.
                  rng.NumberFormat = "";
                  rng.FormatConditions.Delete();
                  rng.Interior.ColorIndex = 0;
                  rng.Borders[XlBordersIndex.xlInsideHorizontal].LineStyle = (dynamic)Constants.xlNone;
                  rng.Borders[XlBordersIndex.xlEdgeRight].LineStyle = (dynamic)Constants.xlNone;
                  rng.Borders[XlBordersIndex.xlEdgeLeft].LineStyle = (dynamic)Constants.xlNone;
                  rng.Borders[XlBordersIndex.xlEdgeBottom].LineStyle = (dynamic)Constants.xlNone;
                  dynamic n = nm;
                  // The foreach runs over a copied list of Names, so deleting here does not
                  // disturb the enumeration.
                  CurrentApplication.Names._Default(n.Name).Delete();
                }
              }
            }
            else
            {
              return ReadFromDefFile(ref fileName, extendedAttributes);
            }
          }
          else
          {
            return (false, string.Empty);
          }
          return ReadFromDefFile(ref fileName, extendedAttributes);
        }
        else
        {
          return ReadFromDefFile(ref fileName, extendedAttributes);
        }
      }
      // A blank file name returns here, after only the CorrectRangeNames pass has run.
      return (false, "No file name entered");
    }

    /// <summary>
    /// Applies CheckSheetName to SheetName, the active worksheet's name. The result is the prefix
    /// written in front of "__".
    /// </summary>
    private string CheckSheetName()
    {
      return CheckSheetName(SheetName);
    }

    /// <summary>
    /// For each definition, adds a workbook name of the checked sheet name plus "__" plus the
    /// stored name, referring to the stored address on the active sheet. It then applies the stored
    /// number format, alignment, format condition, fill and thin borders. Afterwards it repairs
    /// names, rebuilds status and reformats every tracked property with headings on, but with cell
    /// format and column colours off. Success needs at least one definition in the file.
    /// </summary>
    private (bool success, string errorMessage) ReadFromDefFile(ref string sFile, ExtendedRangeAttributesDTO extenedAttributes)
    {
      RangeDefinitionsDetail rngDetails;
      if (!string.IsNullOrWhiteSpace(sFile) && File.Exists(sFile))
      {
        try
        {
          rngDetails = ObjectXMLSerializer<RangeDefinitionsDetail>.Load(sFile);

        }
        catch (Exception)
        {
          return (false, $"'{sFile}' is not a valid file.");
        }
        foreach (var rd in rngDetails.RangeDefinitions)
        {
          var xlSheetName = CheckSheetName();
          // The saved address starts with "!", which the replace and trim remove before the active
          // sheet name is put in front. On sheet Data, "!$B$2:$B$9" becomes "=Data!$B$2:$B$9".
          string refersTo = "=" + CurrentWorksheet().Name + "!" + Strings.Trim(rd.ReferTo.Replace("!", " "));
          // The prefix comes from CheckSheetName, while refersTo uses the raw sheet name.
          string rangeName = xlSheetName + "__" + rd.Name;
          try
          {
            CurrentApplication.ActiveWorkbook.Names.Add(rangeName, refersTo);
          }
          catch (Exception)
          {
            // A failed add is tried once more with the same arguments. A second failure is
            // ignored.
            try
            {
              CurrentApplication.ActiveWorkbook.Names.Add(rangeName, refersTo);
            }
            catch (Exception)
            {
            }
          }
          // This lookup needs the name added above. If neither add succeeded, it throws and ends
          // the load.
          Range rng = CurrentWorksheet().Range[rangeName];
          FormatCondition fc = null;
          try
          {
            if (!string.IsNullOrWhiteSpace(rd.Format))
            {
              rng.NumberFormat = Strings.Trim(rd.Format);
            }
            if (!string.IsNullOrWhiteSpace(rd.Alignment))
            {
              // Only the two stored values checked here are mapped, to xlLeft and xlRight. Any
              // other stored value leaves the alignment unchanged.
              if (Conversions.ToDouble(rd.Alignment) == -4131D)
              {
                rng.HorizontalAlignment = (dynamic)Constants.xlLeft;
              }
              else
              {
                if (Conversions.ToDouble(rd.Alignment) == -4152D)
                {
                  rng.HorizontalAlignment = (dynamic)Constants.xlRight;
                }
              }
            }
            if (!string.IsNullOrWhiteSpace(rd.Type) && !string.IsNullOrWhiteSpace(rd.Formula1))
            {
              // The stored type text is converted to a short and cast to XlFormatConditionType. If
              // this throws, the remaining format steps are skipped by the catch.
              fc = rng.FormatConditions.Add((XlFormatConditionType)Conversions.ToShort(rd.Type), Type.Missing, rd.Formula1);
            }
            // A stored colour of 0 means none was saved. fc is only non-null when a condition was
            // added above.
            if (rd.AlterColour != 0 && fc != null)
            {
              (fc as dynamic).Interior.Color = rd.AlterColour;
            }
            if (!ReferenceEquals(rng.Interior, null))
            {
              // The stored RangeColour is applied as given, including the white that
              // SaveToRangeDefinition writes in place of 0.
              rng.Interior.Color = rd.RangeColour;
            }
          }
          catch (Exception)
          {
          }
          // Borders are drawn unless RangeColour equals -4142. This runs outside the try, so a
          // border failure ends the load.
          if (!(rd.RangeColour == -4142d))
          {
            {
              Border insideHorizontalBorder = rng.Borders[XlBordersIndex.xlInsideHorizontal];
              insideHorizontalBorder.Weight = XlBorderWeight.xlThin;
              insideHorizontalBorder.LineStyle = XlLineStyle.xlContinuous;
              Border rightBorder = rng.Borders[XlBordersIndex.xlEdgeRight];
              rightBorder.Weight = XlBorderWeight.xlThin;
              rightBorder.LineStyle = XlLineStyle.xlContinuous;
              Border leftBorder = rng.Borders[XlBordersIndex.xlEdgeLeft];
              leftBorder.Weight = XlBorderWeight.xlThin;
              leftBorder.LineStyle = XlLineStyle.xlContinuous;
              Border bottomBorder = rng.Borders[XlBordersIndex.xlEdgeBottom];
              bottomBorder.Weight = XlBorderWeight.xlThin;
              bottomBorder.LineStyle = XlLineStyle.xlContinuous;
            }
          }
        }
        // Names just added are repaired and the status cache rebuilt before it is read, so
        // PropertyExists sees the loaded ranges.
        CorrectRangeNames();
        OnResetRangeStatus();
        var rangeGroupStatus = RangeGroupStatusCache.GetData();
        var extendedAttributes = new ExtendedRangeAttributesDTO();
        // Works on a copy, so the overrides below do not change the caller's attributes.
        extendedAttributes.CopyFrom(extenedAttributes);
        extendedAttributes.AddHeaderLabels = true;
        extendedAttributes.AddColumnHeadings = true;
        extendedAttributes.AddCellFormat = false;
        extendedAttributes.ColumnColours.EnableRangeColour = false;
        extendedAttributes.ColumnColours.EnableAlternateRangeColour = false;
        foreach (var metaData in ExcelMetadata())
        {
          // Only properties that now have a tracked range are reformatted.
          if (rangeGroupStatus.PropertyExists(metaData.PropertyName))
          {
            var propertyName = metaData.PropertyName;
            var rng = GetExcelRange(ref propertyName);
            SetRangeFormat(rng, metaData, extendedAttributes);
          }
        }
        // An empty file still runs the repair and reformat steps above before it is reported as a
        // failure.
        if (!ReferenceEquals(rngDetails, null) && rngDetails.RangeDefinitions.Count > 0)
        {
          return (true, string.Empty);
        }
        return (false, "No definition(s) found to load.");
      }
      return (false, $"'{sFile}' does not exist.");
    }

    /// <summary>
    /// Creates the range from the current selection under the property's full name and adds it to
    /// the status list. It then resets status and returns the final address and row count.
    /// </summary>
    public override RangeDetailsDTO AddSelectedRangeToSpreadsheet(ExcelMetaDataField excelRangeMetaData, int rowsToAdd, ExtendedRangeAttributesDTO defaultExtendedAttributes)
    {
      var extendedAttributes = new ExtendedRangeAttributesDTO();
      extendedAttributes.CopyFrom(defaultExtendedAttributes);
      Range rng = AddSelectedRange(_rangeNames.FullRangeName(excelRangeMetaData), excelRangeMetaData, rowsToAdd, defaultExtendedAttributes, GetToolTip(excelRangeMetaData));
      AddRangeToStatusList(excelRangeMetaData);
      OnResetRangeStatus();
      return new RangeDetailsDTO()
      {
        Address = rng.get_Address(),
        RowCount = rng.Rows.Count,
      };
    }

    /// <summary>
    /// Returns the description of the display group whose ID matches the field's DisplayGroup,
    /// treating null as empty. With no match, the DisplayGroup value itself is returned.
    /// </summary>
    private string GetToolTip(ExcelMetaDataField excelRangeMetaData)
    {
      bool groupHeadingFound = false;
      var metaData = excelRangeMetaData.ExcelData;
      string displayGroupDescription = string.Empty;
      foreach (ExcelDisplayGroup excelDispGroup in ExcelMetadata().ExcelGroupHeadingsList)
      {
        if ((excelDispGroup.ID ?? "") == (metaData.DisplayGroup ?? ""))
        {
          displayGroupDescription = excelDispGroup.Description;
          groupHeadingFound = true;
          break;
        }
      }
      if (!groupHeadingFound)
      {
        displayGroupDescription = excelRangeMetaData.ExcelData.DisplayGroup;
      }
      return displayGroupDescription;
    }

    protected override void UpdateRangeName(string sheetNameToUse, string currentRangeName, string rangeNameToUse)
    {
      // Renames an existing application name; currentRangeName must already be defined.
      CurrentApplication.Names._Default(currentRangeName).Name = _rangeNames.FullRangeName(rangeNameToUse);
    }

    /// <summary>
    /// The selection must be one column wide. For non-header fields with rowsToAdd above 0, the
    /// range is resized from its top-left cell to that many rows, so selecting B5 with rowsToAdd 10
    /// names B5:B14. Header fields must end up one row high. The range is then named and formatted.
    /// </summary>
    private Range AddSelectedRange(string rangeName, ExcelMetaDataField excelRangeMetaData, int rowsToAdd, ExtendedRangeAttributesDTO defaultExtendedAttributes, string toolTipTitle)
    {
      Range rng = CurrentApplication.Selection;
      var metaData = excelRangeMetaData.ExcelData;
      var extendedAttributes = new ExtendedRangeAttributesDTO();
      extendedAttributes.CopyFrom(defaultExtendedAttributes);
      if (rng.Columns.Count > 1)
      {
        throw new SheetValidationException($"Adding {rangeName} error: Only one column should be selected. Adding for address {rng.get_Address()}");
      }
      if (rowsToAdd > 0 & metaData.HeaderDetailIndicator != HeadDetailInd.Header)
      {
        rng = rng.Resize[rowsToAdd];
      }
      int addressRows = rng.Rows.Count;
      if (metaData.HeaderDetailIndicator == HeadDetailInd.Header & (addressRows > 1))
      {
        throw new SheetValidationException("Only one row should be selected for header type ranges");
      }
      // Assigning Name defines the workbook name for this range, or redefines it if the name
      // already exists.
      rng.Name = rangeName;
      SetRangeFormat(rng, excelRangeMetaData, extendedAttributes);
      return rng;
    }

    /// <summary>
    /// Returns at once when IgnoreAllFormatting is set. Otherwise it sets number format and
    /// alignment by type, adds at most one validation rule, and writes the tooltip. It then settles
    /// the heading flags and passes everything to FormatRange. The separators read below are
    /// written onto extendedAttributes, so the object passed in is changed.
    /// </summary>
    private void SetRangeFormat(Range rngSelected, ExcelMetaDataField excelRangeMetaData, ExtendedRangeAttributesDTO extendedAttributes)
    {
      int addressRows;
      bool addColumnHeadings;
      bool addHeaderLabels;
      string toolTipMessage;
      var metaData = excelRangeMetaData.ExcelData;

      if (extendedAttributes.IgnoreAllFormatting)
      {
        return;
      }
      // The row count is taken before any change and passed to SetRangeHeading.
      addressRows = rngSelected.Rows.Count;
      if (extendedAttributes.AddCellFormat)
      {
        switch (excelRangeMetaData.PropertyType)
        {
          case PropertyType.Date:
            {
              rngSelected.NumberFormat = DateFormat();
              rngSelected.HorizontalAlignment = (dynamic)Constants.xlLeft;
              break;
            }
          case PropertyType.Decimal:
          case PropertyType.Double:
            {

              // Two decimal places give "0.00_ ;-0.00", and 0 gives "0_ ;-0". The "_ " pads
              // positive numbers by the width of a space.
              if (metaData.DecimalPlaces == 0)
              {
                rngSelected.NumberFormat = "0_ ;-0";
              }
              else
              {
                string decimalPlaces = new string('0', metaData.DecimalPlaces);
                rngSelected.NumberFormat = $"0.{decimalPlaces}_ ;-0.{decimalPlaces}";
              }
              rngSelected.HorizontalAlignment = (dynamic)Constants.xlRight;
              break;
            }
          case PropertyType.String:
            {

              // "@" is Excel's text format, so entries such as codes with leading zeros stay as
              // typed.
              rngSelected.NumberFormat = "@";
              rngSelected.HorizontalAlignment = (dynamic)Constants.xlLeft;
              break;
            }
          case PropertyType.Integer:
          case PropertyType.Boolean:
            {
              rngSelected.NumberFormat = "0";
              rngSelected.HorizontalAlignment = (dynamic)Constants.xlRight;
              break;
            }
        }
      }
      string description = excelRangeMetaData.Description;
      // Only one branch runs. String length validation needs a non-zero Length. Decimal fields,
      // strings with Length 0 and booleans fall to the input-only rule, and only when tooltips are
      // on.
      if (extendedAttributes.AddValidation & excelRangeMetaData.PropertyType == PropertyType.String & excelRangeMetaData.Length != 0)
      {
        AddValidation(rngSelected.Validation, XlDVType.xlValidateTextLength, XlFormatConditionOperator.xlLessEqual, excelRangeMetaData.Length, $"{description} cannot have more than {excelRangeMetaData.Length}", "Input data error");
      }
      else if (extendedAttributes.AddValidation & excelRangeMetaData.PropertyType == PropertyType.Double)
      {
        // Any value above -9999999999 passes, so the rule mostly rejects non-numeric entries.
        AddValidation(rngSelected.Validation, XlDVType.xlValidateDecimal, XlFormatConditionOperator.xlGreater, "-9999999999", $"{description} can only have numbers entered", "Input data error");
      }
      else if (extendedAttributes.AddValidation & excelRangeMetaData.PropertyType == PropertyType.Integer)
      {
        AddValidation(rngSelected.Validation, XlDVType.xlValidateWholeNumber, XlFormatConditionOperator.xlGreater, "-9999999999", $"{description} can only have integers entered", "Input data error");
      }
      else if (extendedAttributes.AddValidation & excelRangeMetaData.PropertyType == PropertyType.Date)
      {
        AddValidation(rngSelected.Validation, XlDVType.xlValidateDate, XlFormatConditionOperator.xlGreater, "1900-01-01", $"{description} can only have dates entered", "Input data error");
      }
      else
      {
        if (extendedAttributes.AddToolTips)
        {
          // An input-only rule accepts any value but gives the cell somewhere to hold the input
          // message set below.
          AddValidation(rngSelected.Validation, XlDVType.xlValidateInputOnly, 0, 0, "", "");
        }
      }
      if (extendedAttributes.AddToolTips)
      {
        try
        {
          // Any failure while writing the tooltip is reported to RangeAddTooltipErrorHandler with
          // 1 instead of being rethrown.
          var xlValidation = rngSelected.Validation;
          xlValidation.InputTitle = GetToolTip(excelRangeMetaData);
          toolTipMessage = excelRangeMetaData.Description + "\n";
          if (excelRangeMetaData.ExcelData.SpecialProperties.HasFlag(ExcelSpecialProperties.DownloadOnly))
          {
            toolTipMessage += "Download Only" + "\n";
          }
          switch (excelRangeMetaData.PropertyType)
          {
            case PropertyType.Date:
              {
                // The hint always says dd/mm/yyyy, whatever order DateFormat picks.
                xlValidation.InputMessage = toolTipMessage + "Enter a date in dd/mm/yyyy format";
                break;
              }
            case PropertyType.Decimal:
            case PropertyType.Double:
              {
                if (metaData.IsPercentageProperty)
                {
                  xlValidation.InputMessage = toolTipMessage + "Enter a percentage";
                }
                else
                {
                  xlValidation.InputMessage = toolTipMessage + "Enter a number";
                }
                break;
              }
            case PropertyType.String:
              {
                // A Length of 20 appends "Enter up to 20 characters". A Length of 0 adds nothing
                // after the description line.
                xlValidation.InputMessage = toolTipMessage + ((excelRangeMetaData.Length == 0) ? string.Empty : ("Enter up to " + excelRangeMetaData.Length + " characters"));
                break;
              }
            case PropertyType.Integer:
              {

                xlValidation.InputMessage = toolTipMessage + "Enter an integer";
                break;
              }
          }
        }
        catch (Exception)
        {
          if (RangeAddTooltipErrorHandler != null)
            RangeAddTooltipErrorHandler(1);
        }
      }
      addHeaderLabels = extendedAttributes.AddHeaderLabels;
      addColumnHeadings = extendedAttributes.AddColumnHeadings;
      // SetRangeHeading receives both flags by reference, and FormatRange uses the values it
      // leaves.
      SetRangeHeading(excelRangeMetaData, ref addColumnHeadings, ref addHeaderLabels, addressRows);
      // Separators come from Excel's international settings, so the conditional formula in
      // FormatRange uses the locale's argument separator, such as ";".
      extendedAttributes.ListSeparator = Conversions.ToString(CurrentApplication.get_International(XlApplicationInternational.xlListSeparator));
      extendedAttributes.DecimalSeparator = Conversions.ToString(CurrentApplication.get_International(XlApplicationInternational.xlDecimalSeparator));
      FormatRange(rngSelected, excelRangeMetaData, extendedAttributes, ref addColumnHeadings, ref addHeaderLabels);
    }

    /// <summary>
    /// Writes a heading in the cell above the range, or, when headings are off and labels on, a
    /// label in the cell to the left. It then applies fill, borders, an alternate-row rule, a
    /// forced width and a bottom line as the attributes ask. Any failure is rethrown as a plain
    /// Exception with "Error setting format " before the message.
    /// </summary>
    private void FormatRange(Range rangeArea, ExcelMetaDataField excelMetaDataField, ExtendedRangeAttributesDTO extendedAttributes, ref bool addColumnHeadings, ref bool addHeaderLabels)
    {
      Range rngTemp;
      Border insideHorizontalBorder;
      Border rightBorder;
      Border leftBorder;
      string strConditional;
      object rangeAreaConditional;

      try
      {
        if (addColumnHeadings)
        {
          // rangeArea[1] is the first cell, and offset(-1) moves one row up. For a range starting
          // in row 1 this throws, and the outer catch wraps the error.
          rngTemp = (rangeArea[1] as dynamic).offset(-1);
          rngTemp.Value = excelMetaDataField.ExcelData.RangeHeading;
          rngTemp.EntireColumn.AutoFit();
          SetHeaderRangeFormat(ref rngTemp, extendedAttributes);
        }
        else if (addHeaderLabels)
        {
          try
          {
            // Offset[0, -1] is the cell to the left. A COMException with ErrorCode -2146827284 is
            // ignored; any other is rethrown.
            rangeArea.Offset[0, -1].Value = excelMetaDataField.ExcelData.RangeHeading;
          }
          catch (COMException ex)
          {
            if (ex.ErrorCode != -2146827284)
            {
              throw;
            }
          }
        }
        var columnColours = extendedAttributes.ColumnColours;
        // Fill is applied only when enabled and the HTML colour is not white. FromHtml parses the
        // string, and ToOle converts it to Excel's colour value.
        if (columnColours.EnableRangeColour & ColorTranslator.FromHtml(columnColours.ColumnColour) != Color.White)
        {
          rangeArea.Interior.Color = ColorTranslator.ToOle(ColorTranslator.FromHtml(columnColours.ColumnColour));
          if (!extendedAttributes.DoNotAddBoxLinesIfColoured)
          {
            try
            {
              insideHorizontalBorder = rangeArea.Borders[XlBordersIndex.xlInsideHorizontal];
              insideHorizontalBorder.Weight = XlBorderWeight.xlThin;
              insideHorizontalBorder.LineStyle = XlLineStyle.xlContinuous;
              rightBorder = rangeArea.Borders[XlBordersIndex.xlEdgeRight];
              rightBorder.Weight = XlBorderWeight.xlThin;
              rightBorder.LineStyle = XlLineStyle.xlContinuous;
              leftBorder = rangeArea.Borders[XlBordersIndex.xlEdgeLeft];
              leftBorder.Weight = XlBorderWeight.xlThin;
              leftBorder.LineStyle = XlLineStyle.xlContinuous;
            }
            catch (Exception)
            {
            }
          }
        }
        // Alternate colouring is skipped for single-row ranges and when both colour strings are
        // equal.
        if (columnColours.EnableAlternateRangeColour & columnColours.AlternateColumnColour != columnColours.ColumnColour & !(rangeArea.Rows.Count == 1))
        {
          // With ";" as the list separator the formula is "=MOD(ROW(); 2)=0", which is true on
          // even rows.
          strConditional = $"=MOD(ROW(){extendedAttributes.ListSeparator} 2)=0";
          try
          {
            rangeAreaConditional = strConditional;
            rangeArea.FormatConditions.Add(XlFormatConditionType.xlExpression, Type.Missing, rangeAreaConditional);

          }
          catch (Exception)
          {
            // If the add fails, existing conditions are cleared row by row and the add is tried
            // once more. That retry is outside any inner try, so a second failure reaches the
            // outer catch.
            for (int r = 1, loopTo = rangeArea.Rows.Count; r <= loopTo; r++)
            {
              Range rngRow = rangeArea[r];
              if (rngRow.FormatConditions.Count > 0)
              {
                rngRow.FormatConditions.Delete();
              }
            }
            rangeAreaConditional = strConditional;
            rangeArea.FormatConditions.Add(XlFormatConditionType.xlExpression, Type.Missing, rangeAreaConditional);
          }
          // FormatConditions is indexed from 1, so this colours the first condition on the range.
          rangeArea.FormatConditions[1].Interior.Color = ColorTranslator.ToOle(ColorTranslator.FromHtml(columnColours.AlternateColumnColour));
        }
        // -1 means no forced width. Any other value sets the width of every column the range
        // touches.
        if (extendedAttributes.SetForceColumnWidth != -1)
        {
          rangeArea.EntireColumn.ColumnWidth = extendedAttributes.SetForceColumnWidth;
        }
        if (extendedAttributes.AddLineAtBottomOfRange)
        {
          {
            Border bottomBorder = rangeArea.Borders[XlBordersIndex.xlEdgeBottom];
            bottomBorder.LineStyle = XlLineStyle.xlContinuous;
            bottomBorder.Weight = XlBorderWeight.xlThin;
          }
        }
      }
      catch (Exception ex)
      {
        throw new Exception("Error setting format " + ex.Message);
      }
    }

    /// <summary>
    /// rng is taken from the workbook name, so the formats are removed from its cells on whichever
    /// sheet they are. The final name deletion runs even when IsValidRange is false.
    /// </summary>
    public override void DeleteRange(string rangeName, ExtendedRangeAttributesDTO extendedAttributes)
    {
      // When the name is valid, it removes the validation. With non-null attributes not set to
      // ignore formatting, it also clears the heading cell, the first format condition, the number
      // format and the standard borders and fill, each as the attributes ask.
      if (_spreadsheetIO.IsValidRange(rangeName))
      {
        Range rng = null;
        try
        {
          // A failed lookup leaves rng null.
          rng = ActiveWrkBook.Names.Item(rangeName, Type.Missing, Type.Missing).RefersToRange;
        }
        catch (Exception)
        {
        }
        if (!ReferenceEquals(extendedAttributes, null) && !extendedAttributes.IgnoreAllFormatting)
        {
          // Cells[0, 1] is relative to the range, so row 0 is the cell directly above its first
          // cell, where FormatRange writes the heading.
          if (extendedAttributes.ColumnColours.EnableRangeColour & extendedAttributes.AddColumnHeadings && rng.Rows.Count > 1)
          {
            rng.Cells[0, 1] = "";
            (rng.Cells[0, 1] as dynamic).Interior.ColorIndex = Constants.xlNone;
            var rngCells = rng.Cells;
            Range rngCell = rngCells[0, 1];
            RestoreStandardFormat(ref rngCell);
            rngCells[0, 1] = rngCell;
          }
        }
        try
        {
          rng.Validation.Delete();
        }
        catch (Exception)
        {
        }
        try
        {
          if (!ReferenceEquals(extendedAttributes, null) && !extendedAttributes.IgnoreAllFormatting)
          {
            // Only the first format condition is deleted; FormatRange adds a single alternate-row
            // condition.
            rng.FormatConditions[1].Delete();
          }
        }
        catch (Exception)
        {
        }
        if (!ReferenceEquals(extendedAttributes, null) && !extendedAttributes.IgnoreAllFormatting)
        {
          if (extendedAttributes.AddCellFormat)
          {
            rng.NumberFormat = "";
          }
          if (extendedAttributes.ColumnColours.EnableRangeColour)
          {
            RestoreStandardFormat(ref rng);
          }
        }
      }
      try
      {
        dynamic n = rangeName;
        // Deletes the application-level name. Failures, such as an undefined name, are ignored.
        CurrentApplication.Names._Default(n).Delete();
      }
      catch (Exception)
      {
      }
    }

    /// <summary>
    /// Clears the inside-horizontal border, all four edge borders and the fill. They share one try,
    /// so a failure at any step skips the remaining steps.
    /// </summary>
    private void RestoreStandardFormat(ref Range rngSelected)
    {
      try
      {
        {
          Border insideHorizontalBorder = rngSelected.Borders[XlBordersIndex.xlInsideHorizontal];
          insideHorizontalBorder.Weight = XlBorderWeight.xlHairline;
          insideHorizontalBorder.LineStyle = XlLineStyle.xlLineStyleNone;
          Border rightBorder = rngSelected.Borders[XlBordersIndex.xlEdgeRight];
          rightBorder.Weight = XlBorderWeight.xlHairline;
          rightBorder.LineStyle = XlLineStyle.xlLineStyleNone;
          Border leftBorder = rngSelected.Borders[XlBordersIndex.xlEdgeLeft];
          leftBorder.Weight = XlBorderWeight.xlHairline;
          leftBorder.LineStyle = XlLineStyle.xlLineStyleNone;
          Border bottomBorder = rngSelected.Borders[XlBordersIndex.xlEdgeBottom];
          bottomBorder.Weight = XlBorderWeight.xlHairline;
          bottomBorder.LineStyle = XlLineStyle.xlLineStyleNone;
          Border topBorder = rngSelected.Borders[XlBordersIndex.xlEdgeTop];
          topBorder.Weight = XlBorderWeight.xlHairline;
          topBorder.LineStyle = XlLineStyle.xlLineStyleNone;
          rngSelected.Interior.ColorIndex = Constants.xlNone;
        }
      }
      catch (Exception)
      {
      }
    }

    /// <summary>
    /// Maps Excel's xlDateOrder setting: "0" gives month first, "1" day first and "2" year first.
    /// Any other value falls back to day first.
    /// </summary>
    protected override string DateFormat()
    {
      const string USDate = "mm/dd/yyyy";
      const string AUDate = "dd/mm/yyyy";
      const string ISODate = "yyyy/mm/dd";
      string dateMethod;
      dateMethod = (CurrentApplication.get_International(XlApplicationInternational.xlDateOrder) as dynamic).ToString();
      switch (dateMethod)
      {
        case "0":
          {
            return USDate;
          }
        case "1":
          {
            return AUDate;
          }
        case "2":
          {
            return ISODate;
          }
        default:
          {
            return AUDate;
          }
      }
    }

    /// <summary>
    /// Bolds, fills (unless the heading colour is white), borders and wraps the heading cell as the
    /// attributes ask. With the headings border on, the bottom edge gets a thick double line.
    /// </summary>
    private void SetHeaderRangeFormat(ref Range rng, ExtendedRangeAttributesDTO extendedAttributes)
    {
      if (extendedAttributes.BoldRangeHeadings)
      {
        rng.Font.Bold = true;
      }
      if (ColorTranslator.FromHtml(extendedAttributes.ColumnColours.HeadingColour) != Color.White)
      {
        rng.Interior.Color = ColorTranslator.ToOle(ColorTranslator.FromHtml(extendedAttributes.ColumnColours.HeadingColour));
      }
      if (extendedAttributes.AddHeadingsBorder)
      {
        {
          Border bottomBorder = rng.Borders[XlBordersIndex.xlEdgeBottom];
          bottomBorder.LineStyle = XlLineStyle.xlDouble;
          bottomBorder.Weight = XlBorderWeight.xlThick;
          Border rightBorder = rng.Borders[XlBordersIndex.xlEdgeRight];
          rightBorder.LineStyle = XlLineStyle.xlContinuous;
          rightBorder.Weight = XlBorderWeight.xlThin;
          Border leftBorder = rng.Borders[XlBordersIndex.xlEdgeLeft];
          leftBorder.LineStyle = XlLineStyle.xlContinuous;
          leftBorder.Weight = XlBorderWeight.xlThin;
          Border topBorder = rng.Borders[XlBordersIndex.xlEdgeTop];
          topBorder.LineStyle = XlLineStyle.xlContinuous;
          topBorder.Weight = XlBorderWeight.xlThin;
        }
      }
      if (extendedAttributes.WrapHeaderText)
      {
        rng.WrapText = true;
      }
    }

    /// <summary>
    /// Tries to add the rule. On failure it deletes the existing validation and tries once more. A
    /// second failure is reported to the tooltip handler for input-only rules, or to the validation
    /// handler otherwise, and false is returned. The error message and title are set afterwards in
    /// every case.
    /// </summary>
    private bool AddValidation(Validation xlValidation, XlDVType xldvType, XlFormatConditionOperator xlConditionalOperator, dynamic compareValue, string errorMessage, string errorTitle)
    {
      bool success = true;
      try
      {
        // Input-only rules take no operator or value, so Add gets only the type.
        if (xldvType == XlDVType.xlValidateInputOnly)
        {
          xlValidation.Add(XlDVType.xlValidateInputOnly);
        }
        else
        {
          // The stop alert style rejects invalid entries instead of only warning.
          xlValidation.Add(xldvType, XlDVAlertStyle.xlValidAlertStop, xlConditionalOperator, compareValue);
        }
      }
      catch (Exception)
      {
        // A cell holds only one validation rule, so an existing one makes Add fail; deleting it
        // lets the retry succeed.
        xlValidation.Delete();
        try
        {
          if (xldvType == XlDVType.xlValidateInputOnly)
          {
            xlValidation.Add(XlDVType.xlValidateInputOnly);
          }
          else
          {
            xlValidation.Add(xldvType, XlDVAlertStyle.xlValidAlertStop, xlConditionalOperator, compareValue);
          }
        }
        catch (Exception)
        {
          if (xldvType == XlDVType.xlValidateInputOnly)
          {
            RangeAddTooltipErrorHandler?.Invoke(1);
          }
          else
          {
            RangeAddValidationErrorHandler?.Invoke();
          }
          success = false;
        }
      }
      xlValidation.ErrorMessage = errorMessage;
      xlValidation.ErrorTitle = errorTitle;
      return success;
    }

    public override void ExportActiveSheet(string fullPath, EnumFileSaveFormat fileSaveFormat)
    {
      // Text exports the active sheet as PDF with document properties included, print areas
      // honoured, the whole page range and no opening afterwards. Any other format saves a copy of
      // the whole workbook with alerts off.
      if (fileSaveFormat == EnumFileSaveFormat.Text)
      {
        (ActiveWrkSheet as dynamic).ExportAsFixedFormat(XlFixedFormatType.xlTypePDF, fullPath, XlFixedFormatQuality.xlQualityStandard, true, false, Type.Missing, Type.Missing, false);
      }
      else
      {
        {
          CurrentApplication.DisplayAlerts = false;
          ActiveWrkBook.SaveCopyAs(fullPath);
        }
        CurrentApplication.DisplayAlerts = true;
      }
    }

    /// <summary>
    /// Acts on multi-row ranges, and on single-row ranges of fields that cannot be a header and are
    /// marked Detail. It clears the old formatting, computes the new extent from the top cell and
    /// deletes the old range. It then selects the new extent and checks that Excel selected exactly
    /// that address, because merged cells can widen a selection. Finally it adds the range again
    /// from the selection.
    /// </summary>
    protected override void ResizeDetailRange(ExcelMetaDataField excelMeta, int newSize, ExtendedRangeAttributesDTO extendedAttributes)
    {
      var propertyName = excelMeta.PropertyName;
      Range orgAddress = GetExcelRange(ref propertyName);
      if (orgAddress.Rows.Count > 1 || !excelMeta.ExcelData.CanBeHeader)
      {
        if (orgAddress.Rows.Count > 1 || excelMeta.ExcelData.HeaderDetailIndicator == HeadDetailInd.Detail)
        {
          if (!extendedAttributes.IgnoreAllFormatting)
          {
            RestoreStandardFormat(ref orgAddress);
          }
          orgAddress = orgAddress.Resize[newSize];
          propertyName = excelMeta.PropertyName;
          DeleteRangeFromSpreadsheet(ref propertyName, extendedAttributes);
          orgAddress.Select();
          Range activeAddress = CurrentApplication.Selection;
          if (orgAddress.get_Address() != activeAddress.get_Address())
          {
            throw new SheetValidationException($"Error resizing {excelMeta.PropertyName.Name}.  The resized range address {activeAddress.get_Address()}  is not the address expected {orgAddress.get_Address()}.{Environment.NewLine}  Is there a merged cell in the resized area?");
          }
          // AddSelectedRangeToSpreadsheet reads CurrentApplication.Selection, which is why the
          // resized range was selected above. newSize becomes rowsToAdd.
          AddSelectedRangeToSpreadsheet(excelMeta, newSize, extendedAttributes);
        }
      }
    }

    private RangeGroupStatusDTO RangeGroupStatus()
    {
      return RangeGroupStatusCache.GetData();
    }

    /// <summary>
    /// A sheet's Rows.Count is the full grid height, not the number of used rows.
    /// </summary>
    public override int ActiveSheetTotalRows()
    {
      return ActiveWrkSheet.Rows.Count;
    }

    /// <summary>
    /// Finds the custom document property named marker. It writes "YES" or "NO" only when the
    /// current value does not already read as val, and returns true. Returns false when no such
    /// property exists, leaving creation to the caller.
    /// </summary>
    private bool SetWorkbookProperty(string marker, bool val)
    {
      foreach (dynamic prop in CurrentApplication.ActiveWorkbook.CustomDocumentProperties as dynamic)
      {
        if ((prop.Name as dynamic) == marker)
        {
          if (!MarkerIsBoolVal(prop.Value.ToString(), val))
          {
            prop.Value = DefaultBoolString(val);
          }
          return true;
        }
      }
      return false;
    }
    /// <summary>
    /// The comparison depends on how SetStringToBoolean reads the stored text.
    /// </summary>
    private static bool MarkerIsBoolVal(string markerVal, bool expectedVal)
    {
      return SpreadsheetIOAPI.SetStringToBoolean(markerVal) == expectedVal;
    }

    private string DefaultBoolString(bool boolVal)
    {
      if (boolVal)
        return "YES";
      return "NO";
    }

    public override void AddMarkerToWorkbook(string marker)
    {
      // When no property exists, a string property not linked to content is added with the value
      // "YES".
      if (!SetWorkbookProperty(marker, val: true))
      {
        (CurrentApplication.ActiveWorkbook as dynamic).CustomDocumentProperties.Add(marker, false, MsoDocProperties.msoPropertyTypeString, DefaultBoolString(true));
      }

    }

    /// <summary>
    /// Only an existing marker is set to NO; no property is created. InternalIsBrowsePresent is
    /// cleared in either case.
    /// </summary>
    public override void DeleteMarkerFromWorkbook(string marker)
    {
      SetWorkbookProperty(marker, val: false);
      InternalIsBrowsePresent = false;
    }

    /// <summary>
    /// True only when a property with exactly this name exists and its value reads as true.
    /// </summary>
    public static bool IsMarkerAdded(Application application, string marker)
    {
      foreach (var prop in application.ActiveWorkbook.CustomDocumentProperties as dynamic)
      {
        if ((prop.Name == marker) && MarkerIsBoolVal(prop.Value.ToString(), true))
          return true;
      }
      return false;
    }

    public override bool IsMarkerAdded(string component)
    {
      return IsMarkerAdded(CurrentApplication, component);
    }

    /// <summary>
    /// ClearContents removes values and formulas across the whole row of the active cell but keeps
    /// formats.
    /// </summary>
    public override void ClearCurrentRow()
    {
      (CurrentApplication.Rows[CurrentApplication.ActiveCell.Row] as dynamic).ClearContents();
    }

    /// <summary>
    /// Gates CurrentApplicationSheetChange; _resumeFastEntry holds the value saved by
    /// SuspendFastEntry.
    /// </summary>
    bool _checkFastEntry;
    bool _resumeFastEntry;
    /// <summary>
    /// Holds the last single cell that raised a value-entered event. It is not cleared afterwards.
    /// </summary>
    private Range _sheetChangeRange;

    /// <summary>
    /// Moves the active cell by the given rows and columns and returns true once the move is made.
    /// </summary>
    protected override bool MoveCellDirection(int rows, int columns)
    {
      if (rows < 0)
      {
        // Excel rows and columns are 1-based, so a move before row 1 or column A returns false
        // rather than letting Offset throw.
        if (CurrentApplication.ActiveCell.Row + rows < 1)
        {
          return false;
        }
      }
      if (columns < 0)
      {
        // From A5 with columns -1, the sum is 1 + -1 = 0, so false is returned and nothing moves.
        if (CurrentApplication.ActiveCell.Column + columns < 1)
        {
          return false;
        }
      }
      CurrentApplication.ActiveCell.Offset[rows, columns].Select();
      return true;
    }

    public override bool IsEditing()
    {
      return IsEditing(CurrentApplication);
    }
    /// <summary>
    /// A non-interactive application reports false without probing. Otherwise a throw from setting
    /// Interactive to false is taken as cell editing. A successful probe sets Interactive back to
    /// true.
    /// </summary>
    public static bool IsEditing(Application application)
    {
      bool interactive = application.Interactive;
      if (interactive == false)
      {
        return false;
      }

      try
      {
        application.Interactive = false;
      }
      catch
      {
        return true;
      }

      application.Interactive = true;
      return false;
    }

    /// <summary>
    /// Finds the sheet named afterWorksheet to place the new one after it, and any worksheet
    /// already using the target name. If one exists, the callback decides: false aborts, and true
    /// deletes it, ignoring any failure. The new sheet goes after afterWorksheet, or at Excel's
    /// default position when none matched. It is then named and activated.
    /// </summary>
    public override bool CreateWorksheet(string afterWorksheet, string worksheetName, Func<string, bool> funcIfWorksheetExists)
    {
      Worksheet beforeWorksheet = null;
      Worksheet newWorksheet = null;

      if (!string.IsNullOrWhiteSpace(afterWorksheet))
      {
        beforeWorksheet = (from w in ActiveWrkBook.Sheets.OfType<Worksheet>() where (w.Name ?? "") == (afterWorksheet ?? "") select w).FirstOrDefault();
      }
      foreach (Worksheet worksheet in ActiveWrkBook.Worksheets)
      {
        if (worksheet.Name == worksheetName)
        {
          newWorksheet = worksheet;
          break;
        }
      }
      if (!ReferenceEquals(newWorksheet, null))
      {
        {
          if (!funcIfWorksheetExists(worksheetName))
          {
            return false;
          }
          try
          {
            // Suppresses Excel's delete confirmation. The finally turns alerts back on even when
            // Delete throws.
            ActiveWrkBook.Application.DisplayAlerts = false;
            newWorksheet.Delete();
          }
          catch (Exception)
          {
          }
          finally
          {
            ActiveWrkBook.Application.DisplayAlerts = true;
          }
        }
      }
      if (!ReferenceEquals(beforeWorksheet, null))
      {
        newWorksheet = (Worksheet)ActiveWrkBook.Sheets.Add(Type.Missing, beforeWorksheet);
      }
      else
      {
        newWorksheet = (Worksheet)ActiveWrkBook.Sheets.Add();
      }
      newWorksheet.Name = worksheetName;
      newWorksheet.Activate();
      return true;
    }

    public override void ShowMessage(string message)
    {
    }

    public override bool IsRangeSelected()
    {
      // TypeName gives the COM type name of the selection, so shapes, charts and other objects
      // report false.
      return Information.TypeName(CurrentApplication.Selection) == "Range";
    }
  }

}
