/*
 * Checks the named ranges recorded in a cached range-status snapshot against cached spreadsheet
 * metadata and the live sheet, and gathers every problem as an error or warning message.
 * InternalValidateRanges first runs five checks in a fixed order: missing mandatory ranges, range
 * sizes, pairwise overlaps, mutually exclusive pairs and sublists in groups with multiple rows. It
 * then asks the spreadsheet to validate each recorded range and copies the returned size and
 * address back onto the status entry. Last, it checks the type-specific mandatory ranges of
 * transaction groups whose size is above zero, and it stores the full list in the snapshot's
 * ValidationErrors.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Linq.Expressions;
using Prilelia.DTO.Base;
using Prilelia.Excelerator.Exceptions;
using Prilelia.Excelerator.Types;
using Prilelia.Excelerator.Types.Interfaces;
using Prilelia.Excelerator.Types.MetaData;
using Prilelia.Excelerator.Types.Metadata;
using Ranges = Prilelia.Excelerator.Types.Ranges;

namespace Prilelia.Excelerator.Core
{
    public class RangeStatusValidator
    {
        /// <summary>
        /// Collaborators are set once in the constructor and read again on every validation run.
        /// </summary>
        protected readonly ISpreadsheetIO SpreadsheetIO;
        protected readonly IReadonlyRangeGroupStatusCache RangeGroupStatusCache;
        protected readonly IExcelMetaDataCache ExcelMetaDataCache;

        public RangeStatusValidator(ISpreadsheetIO spreadsheetIo,
                                    IReadonlyRangeGroupStatusCache rangeGroupStatusCache,
                                    IExcelMetaDataCache excelMetaDataCache)
        {
            SpreadsheetIO = spreadsheetIo;
            RangeGroupStatusCache = rangeGroupStatusCache;
            ExcelMetaDataCache = excelMetaDataCache;
        }

        /// <summary>
        /// Equivalent to ValidateRanges(false).
        /// </summary>
        public List<ErrorMessageDTO> ValidateRanges()
        {
            return InternalValidateRanges(false);
        }

        /// <summary>
        /// When throwExceptionOnError is true, a missing mandatory range throws at once, any later
        /// collected message throws SheetValidationException, and a failure while validating a
        /// single range is rethrown.
        /// </summary>
        public List<ErrorMessageDTO> ValidateRanges(bool throwExceptionOnError)
        {
            return InternalValidateRanges(throwExceptionOnError);
        }

        /// <summary>
        /// Virtual, so a subclass can replace the whole sequence of checks.
        /// </summary>
        protected virtual List<ErrorMessageDTO> InternalValidateRanges(bool throwExceptionOnError)
        {
            var errors = new List<ErrorMessageDTO>();

            ExcelMetaDataDTO excelMetaDataDTO = ExcelMetaDataCache.GetData();
            // rngStatusDTO is changed in place below: range sizes, RefersTo values and its
            // ValidationErrors list.
            Ranges.RangeGroupStatusDTO rngStatusDTO = RangeGroupStatusCache.GetData();
            // One name builder is shared by the overlap check and the per-range validation loop.
            var excelRangeNames = new ExcelRangeNames(() => SpreadsheetIO.SheetName);

            // Runs first, so with throwExceptionOnError set a missing mandatory range throws
            // before any other check runs.
            errors.AddRange(CheckMandatoryRanges(rngStatusDTO, excelMetaDataDTO, throwExceptionOnError));

            errors.AddRange(rngStatusDTO.CheckRangeSizes(excelMetaDataDTO));

            // Adds WarningMessageDTO entries to the same list, so overlaps also count toward the
            // throw test below.
            errors.AddRange(CheckOverLappingRanges(rngStatusDTO, excelMetaDataDTO, excelRangeNames));

            errors.AddRange(CheckMutuallyExclusiveRanges(rngStatusDTO, excelMetaDataDTO));

            //SubLists should not be multirow.
            errors.AddRange(CheckSubLists(rngStatusDTO, excelMetaDataDTO));

            // This runs only after all five checks. Because the mandatory check would already have
            // thrown, errors[0] comes from the size, overlap, exclusive or sublist checks. Only
            // its description is reported.
            if (errors.Count > 0 && throwExceptionOnError)
            {
                throw new SheetValidationException(errors[0].Description);
            }

            // Each recorded range is validated on the sheet. The result holds either an error in
            // Item1, or a size and a RefersTo value in Item2 and Item3.
            foreach (Ranges.RangeStatus rangeStatus in rngStatusDTO.StatusList)
            {
                try
                {
                    // An exception from this lookup, from building the name or from the sheet call
                    // is handled by the catch below.
                    ExcelMetaDataField excelMetaDataField = excelMetaDataDTO[rangeStatus.PropertyName.FullName()];
                    string fullRangeName = excelRangeNames.FullRangeName(excelMetaDataField);
                    var result = SpreadsheetIO.ValidateRange(fullRangeName);
                    // On failure, RangeSize and RefersTo keep whatever values they had before this
                    // run.
                    if (result.Item1 != null)
                    {
                        errors.Add(result.Item1);
                    }
                    else
                    {
                        rangeStatus.RangeSize = result.Item2;
                        rangeStatus.RefersTo = result.Item3;
                    }
                }
                catch (Exception ex)
                {
                    // A bare throw keeps the original stack. Otherwise the exception text becomes
                    // an error keyed by the property's full name.
                    if (throwExceptionOnError)
                        throw;

                    errors.Add(new ErrorMessageDTO
                    {
                        Description = ex.Message,
                        MessageId = rangeStatus.PropertyName.FullName()
                    });
                }
            }

            //Check mandatories in present Transaction groups only
            var validSheetTGs = rngStatusDTO.GroupSizes.Where(x => x.Value > 0);

            // Groups sized 0 are skipped, so their type-specific mandatory ranges are never
            // demanded. Each key is looked up in TransactionGroups to get the group's DTO type.
            foreach (var kvp in validSheetTGs)
            {
                Type tgType = excelMetaDataDTO.TransactionGroups[kvp.Key].DTOType;

                // DTO types without an entry in MandatoryForTypeList have nothing to check.
                if (!excelMetaDataDTO.MandatoryForTypeList.ContainsKey(tgType)) continue;

                foreach (string prop in excelMetaDataDTO.MandatoryForTypeList[tgType])
                {
                    // A range that is both globally mandatory and listed for this type yields a
                    // message here as well as in CheckMandatoryRanges.
                    if (!rngStatusDTO.PropertyExists(prop))
                    {
                        errors.Add(CreateMandatoryRangeMissingMessage(excelMetaDataDTO[prop]));
                    }
                }

            }


            // Clear then AddRange replaces the results of any earlier run. The returned list is
            // the snapshot's own list, not a copy.
            rngStatusDTO.ValidationErrors.Clear();
            rngStatusDTO.ValidationErrors.AddRange(errors);

            return rngStatusDTO.ValidationErrors;
        }

        /// <summary>
        /// Each key/value pair names two ranges that may not both exist. Each pair found present
        /// yields one message, keyed on the first name.
        /// </summary>
        private static List<ErrorMessageDTO> CheckMutuallyExclusiveRanges(Ranges.RangeGroupStatusDTO rngStatusDTO,
                                                                          ExcelMetaDataDTO excelMetaDataDTO)
        {
            var errors = new List<ErrorMessageDTO>();

            foreach (var kvpInMutuallyExclusiveRanges in excelMetaDataDTO.MutuallyExclusiveRanges)
            {
                if (rngStatusDTO.PropertyExists(kvpInMutuallyExclusiveRanges.Key) &&
                    rngStatusDTO.PropertyExists(kvpInMutuallyExclusiveRanges.Value))

                {
                    var sMsg = "Cannot have both range " + kvpInMutuallyExclusiveRanges.Key + " and range " +
                               kvpInMutuallyExclusiveRanges.Value + " present on the sheet";

                    errors.Add(new ErrorMessageDTO()
                    {
                        Description = sMsg,
                        MessageId = kvpInMutuallyExclusiveRanges.Key,
                        SourceId = kvpInMutuallyExclusiveRanges.Key
                    });
                }
            }

            return errors;
        }


        /// <summary>
        /// Compares every unordered pair once, with i below j. With n entries that is n(n-1)/2
        /// calls, so 4 ranges make 6 intersect tests. With 0 or 1 entries the loops do nothing.
        /// </summary>
        private List<ErrorMessageDTO> CheckOverLappingRanges(Ranges.RangeGroupStatusDTO rangeGroupStatusDTO,
                                                              ExcelMetaDataDTO excelMetaDataDTO,
                                                              IRangeNames rangeNames)
        {
            var errors = new List<ErrorMessageDTO>();
            Ranges.RangeStatusList statusList = rangeGroupStatusDTO.StatusList;

            for (int i = 0; i <= statusList.Count - 2; i++)
            {
                for (int j = i + 1; j <= statusList.Count - 1; j++)
                {
                    string lval = statusList[i].PropertyName.FullName();
                    string rval = statusList[j].PropertyName.FullName();

                    ExcelMetaDataField excelMetaDataDTO1 = excelMetaDataDTO.GetItem(lval);
                    ExcelMetaDataField excelMetaDataDTO2 = excelMetaDataDTO.GetItem(rval);

                    string excelMetaDataDTO1FullRangeName = rangeNames.FullRangeName(excelMetaDataDTO1);
                    string excelMetaDataDTO2FullRangeName = rangeNames.FullRangeName(excelMetaDataDTO2);

                    // The label prefers ExcelData.Description and falls back to the field's
                    // Description when that is empty or whitespace.
                    string left = string.IsNullOrWhiteSpace(excelMetaDataDTO1.ExcelData.Description)
                                  ? excelMetaDataDTO1.Description
                                  : excelMetaDataDTO1.ExcelData.Description;
                    string right = string.IsNullOrWhiteSpace(excelMetaDataDTO2.ExcelData.Description)
                                  ? excelMetaDataDTO2.Description
                                  : excelMetaDataDTO2.ExcelData.Description;

                    // Each overlap produces two warnings, one keyed on each range's property, so
                    // both ranges get flagged.
                    if (SpreadsheetIO.RangesIntersect(excelMetaDataDTO1FullRangeName, excelMetaDataDTO2FullRangeName))
                    {

                        var msg = "Range " + left + " is overlapping " + right;
                        var msg2 = "Range " + right + " is overlapping " + left;

                        // Context gets "(Download Only)" appended when the field is read-only or
                        // marked IsDownloadOnly.
                        errors.Add(new WarningMessageDTO()
                        {
                            MessageId = excelMetaDataDTO1.PropertyName.FullName(),
                            Description = msg,
                            Context = left + (excelMetaDataDTO1.IsReadonly ||
                                              excelMetaDataDTO1.ExcelData.SpecialProperties ==
                                              ExcelSpecialProperties.IsDownloadOnly
                                                  ? "(Download Only)"
                                                  : string.Empty)
                        });
                        errors.Add(new WarningMessageDTO()
                        {
                            MessageId = excelMetaDataDTO2.PropertyName.FullName(),
                            Description = msg2,
                            Context = right + (excelMetaDataDTO2.IsReadonly ||
                                               excelMetaDataDTO2.ExcelData.SpecialProperties ==
                                               ExcelSpecialProperties.IsDownloadOnly
                                                   ? "(Download Only)"
                                                   : string.Empty)
                        });
                    }
                }
            }
            return errors;
        }

        /// <summary>
        /// Looks at every metadata field. With the flag set, it throws on the first missing one;
        /// otherwise it collects all of them.
        /// </summary>
        private static List<ErrorMessageDTO> CheckMandatoryRanges(Ranges.RangeGroupStatusDTO rngStatusDTO, ExcelMetaDataDTO excelMetaDataDTO, bool throwExceptionOnError)
        {
            var errors = new List<ErrorMessageDTO>();
            foreach (ExcelMetaDataField excelMetaDataField in excelMetaDataDTO)
            {
                if (excelMetaDataField.IsMandatory && !rngStatusDTO.PropertyExists(excelMetaDataField.PropertyName.FullName()))
                {
                    ErrorMessageDTO error = CreateMandatoryRangeMissingMessage(excelMetaDataField);
                    if (throwExceptionOnError) throw new MandatoryRangeMissingExException(error.Description);
                    errors.Add(error);
                }
            }
            return errors;
        }

        /// <summary>
        /// Builds a message with the fixed MessageId "MandatoryRangeMissing" and passes RangeName
        /// as both parameter and source. Unlike the overlap warnings, IsReadonly does not affect
        /// the Context suffix here.
        /// </summary>
        private static ErrorMessageDTO CreateMandatoryRangeMissingMessage(ExcelMetaDataField excelMetaDataField)
        {
            var descrpt = string.IsNullOrWhiteSpace(excelMetaDataField.ExcelData.Description)
                            ? excelMetaDataField.Description
                            : excelMetaDataField.ExcelData.Description;
            return new ErrorMessageDTO
            {
                Description = "'" + descrpt + "' is mandatory range and it does not exist on the sheet.",
                MessageId = "MandatoryRangeMissing",
                Parameters = new[] { excelMetaDataField.RangeName },
                SourceId = excelMetaDataField.RangeName,
                Context = descrpt + (excelMetaDataField.ExcelData.SpecialProperties ==
                                     ExcelSpecialProperties.IsDownloadOnly
                                         ? "(Download Only)"
                                         : string.Empty)
            };
        }

        /// <summary>
        /// Runs before the per-range loop, so RangeSize here holds values from an earlier run or
        /// load, not from this run's sheet validation.
        /// </summary>
        private static List<ErrorMessageDTO> CheckSubLists(Ranges.RangeGroupStatusDTO rngStatusDTO, ExcelMetaDataDTO excelMetaDataDTO)
        {
            var errors = new List<ErrorMessageDTO>();

            //check transactiongroups with sublists
            foreach (var subListItem in excelMetaDataDTO.Where(x => x.IsSublist))
            {
                // Sublists that are not on the sheet are skipped.
                if (!rngStatusDTO.PropertyExists(subListItem.RangeName)) continue;

                // This lazy query runs only inside Any below. Null names are compared as empty
                // strings, and the sublist's own range is left out.
                var restOfRanges = from x in rngStatusDTO.StatusList
                                   where
                                       (x.RangeSize > 1) && ((x.PropertyName.FullName() ?? "") != (subListItem.RangeName ?? ""
                                           ))
                                   select
                                       excelMetaDataDTO[x.PropertyName.FullName()];

                // Any stops at the first match. A sublist at level 1 next to one other level-1
                // range with RangeSize 3 gives one message, however many conflicts exist.
                if (restOfRanges.Any(exMeta => exMeta.TransactionLevel == subListItem.TransactionLevel)
                )
                {
                    var sMsg = "Cannot use a simple list like " + subListItem.RangeName +
                               " if its transaction group has ranges with multiple rows";

                    errors.Add(new ErrorMessageDTO
                    {
                        Description = sMsg,
                        SourceId = subListItem.Key(),
                        Context = subListItem.Description,
                        MessageId = "SubListGroupMultipleRows"
                    });
                }
            }

            return errors;
        }

        /// <summary>
        /// Keys the message by the full property path that ExUtils.GetFullPropertyName extracts
        /// from the lambda.
        /// </summary>
        public static ErrorMessageDTO CreateError<T>(Expression<Func<T, object>> expression, string description)
        {
            return new ErrorMessageDTO(ExUtils.GetFullPropertyName(expression), description);
        }
    }
}
