using System;
using Prilelia.Excelerator.Types.Exceptions;
using Prilelia.Excelerator.Types.Interfaces;
using Prilelia.Excelerator.Types.MetaData;
using Prilelia.Excelerator.Types.Metadata;
using Prilelia.Excelerator.Types.Ranges;
using log4net;
using System.Linq;
using Microsoft.VisualBasic;

namespace Prilelia.Excelerator.Core
{
    // Getter for RError checks.  Rerror need to know which groups
    // have been defined on a sheet.
    public class RangeGroupStatusLoader : RangeGroupStatusLoaderBase
    {
        public RangeGroupStatusLoader(ISpreadsheetIO spreadsheetIo, IRangeNames rangeNames) : base(spreadsheetIo, rangeNames)
        {
        }

        // Some users have a multi tab range list, but have thrown out the excelerator prefix.
        // For downward compatibility, we're going to assume multi tab ranges are valid if
        // this switch is on.  This also enables downward compatibility support for other
        // features like discontinued ranges.
        public bool AllowForOldStyleRanges { get; set; }
        private static readonly log4net.ILog logger = LogManager.GetLogger("Logger");

        private void DebugLog(string msg) {
            logger?.Debug(msg);
        }
        protected override RangeGroupStatusDTO InternalGetRangesStatus(ExcelMetaDataDTO excelMetaDataDto)
        {
            RangeGroupStatusDTO rangeGroupStatusDTO = new RangeGroupStatusDTO();

            // This is reset on every call because the loop below may turn it off for the sheet.
            RangeNames.UsingSheetRangeNames = true;

            DebugLog("Setting Range Status");

            if (!SpreadsheetIO.ValidState()) {
                throw new ExceleratorException("Worksheet object error when checking if ranges exists on sheet.  No active worksheet.  \r\n Is the workbook in Protected View or perhaps are you editing a cell of data?");
            }

            string foundMultiTabPrefix = ExcelRangeNames.MultiTabSheetPrefix(SpreadsheetIO.SheetName);

            foreach (var rangeName in SpreadsheetIO.DefinedNameList(true)) {
                // We get bad defined names on protected view files.
                // These names won't resolve properly in any case.
                if (rangeName.StartsWith("_xlfn.")) continue;
                DebugLog("Named range:" + rangeName + " found");

                var activeRangeName = rangeName;
                bool foundFromDefaultRange = false;
                
                if (RangeNames.UsingSheetRangeNames) {
                    // If this is multitab, it will start with the tab name and an exclamation
                    // point. We probably won't find here unless this is multi-tab.
                    int startsAt = Strings.InStr(activeRangeName, foundMultiTabPrefix, CompareMethod.Binary);
                    // InStr is 1-based and returns 0 when the prefix is absent, so 1 means the
                    // name begins with the prefix. Replace with start 1 and count 1 removes only
                    // that leading copy.
                    if (startsAt == 1) {
                        // Strip off the tab name and exclamation.  We need the plain excelerator
                        // ranges for the lower test.
                        activeRangeName = Strings.Replace(rangeName, foundMultiTabPrefix, null, 1, 1);
                    } else {
                        // When this switch is off, an unprefixed name is still looked up as it
                        // stands, but it never switches the sheet to unprefixed mode.
                        if (AllowForOldStyleRanges) {
                            DebugLog("Range " + rangeName + " is an Excelerator range without the prefix. Assuming this is an old ranges sheet");
                            activeRangeName = rangeName;
                            foundFromDefaultRange = true;
                        }
                    }
                }
                // Test first to make sure we have a good range.  We don't want to be getting RErrors
                // from defined names that are not ranges.
                var (message, owningFormRow, refersTo) = SpreadsheetIO.ValidateRange(rangeName);

                // Validation uses the full defined name, while the metadata lookup uses the
                // stripped name. Names that fail validation are only logged and skipped.
                if (message != null) {
                    DebugLog("Validation error on range " + rangeName + ":" + message.Description);
                } else {
                    ExcelMetaDataField metaData = excelMetaDataDto.GetForRange(activeRangeName);
                    // now this is meta ranges or something we don't know about.
                    if (metaData != null) {
                        DebugLog("Named range:" + rangeName + " is our range");
                        // The first known range found without the tab prefix switches the rest of
                        // this call to unprefixed names. Later names skip prefix stripping, so a
                        // prefixed name that follows is looked up with its prefix still attached.
                        if (foundFromDefaultRange && RangeNames.UsingSheetRangeNames) {
                            // OK - we have a vanilla range on  a multi-range sheet. Since this violates our
                            // multi-sheet ranges being active, we are going to adjust to be a vanilla sheet.
                            RangeNames.UsingSheetRangeNames = false;
                        }
                        // if this is a single group row, it's a row range.  See release notes for this feature.
                        var row = owningFormRow;
                        bool isFirstHeaderRow = false;
                        if (metaData.ExcelData.CanBeHeader) {
                            // A range is a header only when its metadata allows it and its owning
                            // row is 1.
                            isFirstHeaderRow = (row == 1);
                            if (isFirstHeaderRow)
                                DebugLog("Range " + rangeName + " is elevated to header");
                        }
                        var rangeStatus = new RangeStatus(propertyName:metaData.ExcelData.PropertyName, 
                                                          rangeSize: owningFormRow, 
                                                          usedAsHeader: isFirstHeaderRow);
                        rangeStatus.RefersTo = refersTo;
                        rangeGroupStatusDTO.StatusList.Add(rangeStatus);
                    }
                    else if (excelMetaDataDto.DiscontinuedProperties != null && activeRangeName != null) {
                        // see if this is one of our discontinued props.  These are from
                        // previous releases, so are Excelerator ranges, just without the test showing in meta-data 
                        var discProps = excelMetaDataDto.DiscontinuedProperties.Where(x=>x.PropertyName.ToLower() == activeRangeName.ToLower());
                        // The match ignores case. Only the first matching property is added, once
                        // for each defined name that matches.
                        if (discProps.Any()) {
                            DebugLog(rangeName + " is a discontinued range");
                            rangeGroupStatusDTO.DiscontinuedPropertiesFound.Add(discProps.ElementAtOrDefault(0));
                        }
                    }
                }


            }

            // If no names match, the lists are returned empty rather than null.
            return rangeGroupStatusDTO;
        }
    }
}
