/*
 * Builds one ExcelMetaDataDTO by merging two definitions: the API metadata from IMetaDataSource
 * and the Excel range metadata from IExcelMetaDataSource. The public LoadMetaData reads two option
 * flags and passes them to the private overload. That overload merges the definitions field by
 * field through one RangeNameMerger, led by either the API side or the Excel side depending on
 * MergeByMetadata. It then copies the lists both sources supply, adds mirror download ranges and
 * groups, and expands each array into one range per element. Last, it keeps only the display
 * groups that some range uses.
 */
using Prilelia.API.Types.MetaData;
using Prilelia.Excelerator.Types.Events;
using Prilelia.Excelerator.Types.Interfaces;
using Prilelia.Excelerator.Types.MetaData;
using System;
using System.Linq;
using Autofac.Events;
using System.Collections.Generic;

namespace Prilelia.Excelerator.Core.MetaData
{
    /// <summary>
    /// Class to load Excel MetaData.
    /// </summary>
    public class ExcelMetaDataLoader : IExcelMetaDataLoader
    {
        /// <summary>
        /// Supplies the Excel side: range fields, array definitions, display groups, key ranges and
        /// mutual exclusions.
        /// </summary>
        private readonly IExcelMetaDataSource _excelMetaDataSource;
        /// <summary>
        /// Supplies the API side: DTO fields, array definitions, transaction groups, and
        /// discontinued, list and complex properties.
        /// </summary>
        private readonly API.Types.Interfaces.IMetaDataSource _metaDataSource;
        /// <summary>
        /// May be null; every publish goes through ?. so events are skipped without one.
        /// </summary>
        private readonly IEventPublisher _eventPublisher;
        private readonly IOptionsConfigurationService _optionsConfigurationService;
        /// <summary>
        /// Turns a group ID into the ID of its download copy, e.g. "Prices" becomes
        /// "PricesDownload".
        /// </summary>
        internal const string DownloadRangeFormat = "{0}Download";

        /// <summary>
        /// Initializes a new instance of the <see cref="ExcelMetaDataLoader"/> class.
        /// </summary>
        /// <param name="metaDataSource">The domain DTO metadata provider.</param>
        /// <param name="excelMetaDataSource">The Excel Metadata provider.</param>
        /// <param name="eventPublisher">The Event publisher.</param>
        /// <param name="optionsConfigurationService">The configuration options provider.</param>
        /// <exception cref="ArgumentNullException">
        /// excelMetaDataSource
        /// or
        /// metaDataSource
        /// or
        /// optionsConfigurationService
        /// </exception>
        public ExcelMetaDataLoader(API.Types.Interfaces.IMetaDataSource metaDataSource, IExcelMetaDataSource excelMetaDataSource,
                IEventPublisher eventPublisher, IOptionsConfigurationService optionsConfigurationService)
        {
            _excelMetaDataSource = excelMetaDataSource ?? throw new ArgumentNullException(nameof(excelMetaDataSource));
            _metaDataSource = metaDataSource ?? throw new ArgumentNullException(nameof(metaDataSource));
            // Unlike the other three dependencies, a null publisher is accepted here.
            _eventPublisher = eventPublisher;
            _optionsConfigurationService = optionsConfigurationService ?? throw new ArgumentNullException(nameof(optionsConfigurationService));
        }

        /// <summary>
        /// Gets or sets a value indicating whether the API metadata drives the merge instead of the Excel metadata.
        /// </summary>
        /// <value><c>true</c> if the merge starts from the API metadata; otherwise, <c>false</c>.</value>
        public bool MergeByMetadata { get; set; }

        /// <summary>
        /// Loads the metadata.
        /// </summary>
        /// <returns>ExcelMetaDataDTO.</returns>
        public ExcelMetaDataDTO LoadMetaData()
        {
            // The options are read on every call, so a changed setting takes effect on the next
            // load.
            var usePreviousRangeName = _optionsConfigurationService.GetBooleanValue("UseOldRangeFormat", false);
            var usePreviousRangePrefix = _optionsConfigurationService.GetBooleanValue("UseOldRangeFormat", false);
            return LoadMetaData(usePreviousRangeName, usePreviousRangePrefix);
        }


        /// <summary>
        /// Loads the metadata.
        /// </summary>
        /// <param name="usePreviousRangeName">if set to <c>true</c> [use previous range name].</param>
        /// <param name="usePreviousRangePrefix">if set to <c>true</c> [use previous range prefix].</param>
        /// <returns>ExcelMetaDataDTO.</returns>
        private ExcelMetaDataDTO LoadMetaData(bool usePreviousRangeName, bool usePreviousRangePrefix)
        {
            // Both definitions are fetched fresh on each load; caching is left to the caller.
            var excelMetaDataDefinition = _excelMetaDataSource.GetMetaData();
            var metaDataDefinition = _metaDataSource.GetMetaData();

            // Published before any merging, so handlers receive both definitions as the sources
            // returned them.
            _eventPublisher?.Publish(new BeforeMergingMetaDataEvent(excelMetaDataDefinition, metaDataDefinition));

            // One merger serves both the main merge and the array expansion, so the state it
            // gathers reflects every merged field.
            var rangeNameMerger = new RangeNameMerger(false, usePreviousRangeName, usePreviousRangePrefix,
                excelMetaDataDefinition.PreviousRangeNamePrefix, excelMetaDataDefinition.RangeNameMap)
            {
                TypeNameMap = excelMetaDataDefinition.TypeNameMap
            };

            ExcelMetaDataDTO excelMetaDTO;
            // Either way, only fields that MergeMetaData turns into a non-null result reach the
            // DTO.
            if (MergeByMetadata)
            {
                excelMetaDTO = MergeByAPIFirst(metaDataDefinition, excelMetaDataDefinition, rangeNameMerger);
            }
            else
            {
                excelMetaDTO = MergeByExcelFirst(metaDataDefinition, excelMetaDataDefinition, rangeNameMerger);
            }

            // These values come from the API definition alone; the Excel definition contributes
            // the group headings and key ranges below.
            excelMetaDTO.DiscontinuedProperties = metaDataDefinition.DiscontinuedProperties;
            // Each collection is cleared before it is refilled, so the DTO holds exactly the
            // source entries.
            excelMetaDTO.TransactionGroups.Clear();
            foreach (var transGroup in metaDataDefinition.TransactionGroups)
            {
                excelMetaDTO.TransactionGroups.Add(transGroup);
            }
            excelMetaDTO.ListProperties = metaDataDefinition.ListProperties;
            excelMetaDTO.ComplexProperties = metaDataDefinition.ComplexProperties;
            excelMetaDTO.ExcelGroupHeadingsList.Clear();
            foreach (var groupHeading in excelMetaDataDefinition.GroupHeadingsList)
            {
                excelMetaDTO.ExcelGroupHeadingsList.Add(groupHeading);
            }

            // Runs before LoadArraysMetaData, so only non-array ranges can receive mirror download
            // copies.
            if (excelMetaDataDefinition.HasDownloadOnlyRanges)
            {
                AddDownloadRangesAndGroups(excelMetaDTO, excelMetaDataDefinition);
            }
            // This must run before the key range and mutual exclusion copies below. Array
            // expansion adds per-element entries to the Excel definition's ExtraKeyRanges and
            // MutuallyExclusiveRanges, and those entries have to be in place when the copies are
            // made.
            LoadArraysMetaData(excelMetaDTO, metaDataDefinition, excelMetaDataDefinition, rangeNameMerger);
            // This is read only after array expansion, because the merger also handles every array
            // element.
            excelMetaDTO.UsesDistinctRangeNames = rangeNameMerger.UsesDistinctRangeNames;
            excelMetaDTO.ExtraKeyRanges.Clear();
            excelMetaDTO.KeyRange = excelMetaDataDefinition.KeyRange;
            foreach (var extraKeyRange in excelMetaDataDefinition.ExtraKeyRanges)
            {
                excelMetaDTO.ExtraKeyRanges.Add(extraKeyRange);
            }
            excelMetaDTO.NewExtraKeyRanges.Clear();
            foreach (var newKeyRange in excelMetaDataDefinition.NewExtraKeyRanges)
            {
                excelMetaDTO.NewExtraKeyRanges.Add(newKeyRange.Key, newKeyRange.Value);
            }
            excelMetaDTO.MutuallyExclusiveRanges.Clear();
            foreach (var item in excelMetaDataDefinition.MutuallyExclusiveRanges)
            {
                excelMetaDTO.MutuallyExclusiveRanges.Add(item.Key, item.Value);
            }
            // Unlike the collections above, this one is not cleared first.
            foreach (var item in excelMetaDataDefinition.MandatoryForTypeList)
            {
                excelMetaDTO.MandatoryForTypeList.Add(item.Key, item.Value);
            }

            // Runs last, so groups used only by array elements or download ranges are still kept.
            var usedGroups = CleanUpGroupsFromRanges(excelMetaDTO.ExcelGroupHeadingsList,  excelMetaDTO.ToList());
            excelMetaDTO.ExcelGroupHeadingsList.Clear();
            foreach (var usedGroup in usedGroups)
            {
                excelMetaDTO.ExcelGroupHeadingsList.Add(usedGroup);
            }
            
            return excelMetaDTO;
        }
        /// <summary>
        /// Expands each Excel array definition into one range per element for every property that
        /// the matching API array defines. Excel arrays without an API match, and properties the
        /// API array lacks, add nothing.
        /// </summary>
        private void LoadArraysMetaData(ExcelMetaDataDTO excelMetaDTO, MetaDataDefinition apiMetadataList,
            ExcelBasicMetaData excelBasicData, RangeNameMerger rangeNameMerger)
        {
            foreach (var arrayExBasic in excelBasicData.ExcelArrayMetaDataList)
            {
                ArrayMetaData arrayMd = null;
                MetaDataDefinition metadataItem = null;
                // On success, arrayMd is the API array and metadataItem is the definition that
                // holds it, which may be nested.
                if (HasKey(apiMetadataList, arrayExBasic.Key, ref arrayMd, ref metadataItem))
                {
                    var md = arrayMd;
                    // This is the array property's own field in its containing definition, which
                    // supplies the fallback length and the key root.
                    var dtoMetaData = metadataItem[arrayExBasic.Key];
                    var grpRoot = string.Empty;
                    var hasExGrp = false;
                    // The array's entry is taken out of the mutual exclusion map whether the array
                    // is its key or its value. Each generated element is later mapped to grpRoot
                    // instead, which is the key of the pair when the array is the value.
                    if (excelBasicData.MutuallyExclusiveRanges.ContainsKey(arrayExBasic.Key))
                    {
                        grpRoot = excelBasicData.MutuallyExclusiveRanges[arrayExBasic.Key];
                        excelBasicData.MutuallyExclusiveRanges.Remove(arrayExBasic.Key);
                        hasExGrp = true;
                    }
                    else if (excelBasicData.MutuallyExclusiveRanges.ContainsValue(arrayExBasic.Key))
                    {
                        grpRoot = excelBasicData.MutuallyExclusiveRanges.First(x => (x.Value ?? "") == (arrayExBasic.Key ?? "")).Key;
                        excelBasicData.MutuallyExclusiveRanges.Remove(grpRoot);
                        hasExGrp = true;                        
                    }
                    foreach (var excelRangePropry in arrayExBasic.ExcelBasicMetaDataList)
                    {
                        var fName = excelRangePropry.PropertyName.FullName();
                        string previousVersionRangeName = excelRangePropry.PreviousVersionRangeName;
                        string propertyName = excelRangePropry.PropertyName.Name;
                        if (md.MetaDataDefinition.Contains(fName))
                        {
                            // A positive Excel length overrides the API's. For example, an Excel
                            // ArrayLength of 0 with an API length of 3 yields elements 1 to 3.
                            int length = arrayExBasic.ArrayLength > 0 ? arrayExBasic.ArrayLength : dtoMetaData.ArrayLength;
                            var arrayField = md.MetaDataDefinition[fName];
                            var newField = new MetaDataField();
                            bool isExtra = arrayExBasic.ExtraKeyRanges.Contains(fName);
                            newField.CopyFrom(arrayField);
                            var fieldName = arrayField.Name;
                            for (int i = 1; i <= length; i++)
                            {
                                // The key needs at least one dot, because pName[1] is used as the
                                // element stem.
                                var pName = arrayExBasic.Key.Split('.');
                                string arrayName;
                                // For example, with key "Order.Lines" and field "Qty", the name is
                                // "Lines_2" when the field's BaseDTOType is "Order", and
                                // "Lines_2.Qty" otherwise.
                                if ((pName[0] ?? "") == (arrayField.BaseDTOType ?? ""))
                                {
                                    arrayName = string.Format("{0}_{1}", pName[1], i);
                                }
                                else
                                {
                                    arrayName = string.Format("{0}_{1}", pName[1], i) + "." + fieldName;
                                }
                                if (previousVersionRangeName!=null)
                                {
                                    // The original name is used as a format string with the index,
                                    // e.g. "OldLine{0}" gives "OldLine2". The result overwrites
                                    // the shared field, and it is restored after the loop.
                                    excelRangePropry.PreviousVersionRangeName = string.Format(previousVersionRangeName,i);
                                }                                
                                newField.Name = arrayName;
                                // The Excel field itself is renamed so that MergeMetaData derives
                                // the element's range name from arrayName.
                                excelRangePropry.PropertyName.Name = arrayName;
                                var newMdFld = rangeNameMerger.MergeMetaData(excelRangePropry, newField, dtoMetaData.KeyRoot);
                                newMdFld.ArrayBaseProperty = arrayExBasic.Key;
                                if (!string.IsNullOrWhiteSpace(arrayExBasic.SubGroup))
                                {
                                    newMdFld.ExcelData.DisplayGroup = arrayExBasic.SubGroup + i.ToString();
                                }
                                newMdFld.ExcelData.Description = string.Format(newMdFld.ExcelData.Description, i);
                                newMdFld.Description = newMdFld.ExcelData.Description;
                                newMdFld.ExcelData.RangeHeading = newMdFld.ExcelData.Description;
                                // A row-specific description replaces only ExcelData.Description.
                                // The field's Description and RangeHeading keep the formatted
                                // text.
                                if (arrayExBasic.ExcelRowMetaDataList.ContainsKey(i))
                                {
                                    var excelBasicMetaDataFld = arrayExBasic.ExcelRowMetaDataList[i];
                                    if (!string.IsNullOrWhiteSpace(excelBasicMetaDataFld.Description))
                                    {
                                        newMdFld.ExcelData.Description = excelBasicMetaDataFld.Description;
                                    }
                                }
                                if (hasExGrp)
                                {
                                    excelBasicData.MutuallyExclusiveRanges.Add(newMdFld.PropertyName.FullName(), grpRoot);
                                }
                                // Published before the field is added, with the 1-based element
                                // index.
                                _eventPublisher?.Publish(new OnCreateArrayRangeEvent(newMdFld, i));
                                excelMetaDTO.Add(newMdFld);
                                // Each element of a property that is marked extra in the array
                                // becomes its own extra key range.
                                if (isExtra && !excelBasicData.ExtraKeyRanges.Contains(newMdFld.PropertyName.FullName()))
                                {
                                    excelBasicData.ExtraKeyRanges.Add(newMdFld.PropertyName.FullName());
                                }
                            }
                            // The field gets its own names back (and a key range is added once), so a
                            // definition that its source keeps and hands out again (112's Enterprise
                            // source) expands the same.
                            excelRangePropry.PropertyName.Name = propertyName;
                            excelRangePropry.PreviousVersionRangeName = previousVersionRangeName;
                        }
                    }
                }
            }
        }
        /// <summary>
        /// Searches the array definitions depth first, including arrays nested inside arrays, and
        /// stops at the first key match. Null keys compare as empty strings. When nothing matches,
        /// the ref arguments are left unchanged.
        /// </summary>
        private bool HasKey(MetaDataDefinition def, string key, ref ArrayMetaData arrayMetaData, ref MetaDataDefinition metadataItem)
        {
            foreach (var arrayProp in def.ArrayMetaDataList)
            {
                if ((arrayProp.Key ?? "") == (key ?? ""))
                {
                    arrayMetaData = arrayProp;
                    metadataItem = def;
                    return true;
                }
                if (arrayProp.MetaDataDefinition.ArrayMetaDataList != null && arrayProp.MetaDataDefinition.ArrayMetaDataList.Count > 0)
                {
                    if (HasKey(arrayProp.MetaDataDefinition, key, ref arrayMetaData, ref metadataItem))
                    {
                        return true;
                    }
                }
            }
            return false;
        }
        /// <summary>
        /// Walks every API field. When Excel has no field with the same key, MergeMetaData receives
        /// null, so API fields without an Excel definition still go to the merger.
        /// </summary>
        private ExcelMetaDataDTO MergeByAPIFirst(MetaDataDefinition apiMetadataList, ExcelBasicMetaData excelBasicData, RangeNameMerger rangeNameMerger)
        {
            var excelMetaDTO = new ExcelMetaDataDTO();
            foreach (var apiMetaData in apiMetadataList)
            {
                ExcelBasicMetaDataField excelBasicMetaData = null;
                if (excelBasicData.MetaDataFields.Contains(apiMetaData.Key()))
                {
                    excelBasicMetaData = excelBasicData.MetaDataFields[apiMetaData.Key()];
                }
                var metadata = rangeNameMerger.MergeMetaData(excelBasicMetaData, apiMetaData);

                if (metadata != null)
                {
                    excelMetaDTO.Add(metadata);
                }
            }
            return excelMetaDTO;
        }
        /// <summary>
        /// Walks every Excel field and skips any with a blank full name. An Excel field that the
        /// API does not define stops the whole load with an exception.
        /// </summary>
        private ExcelMetaDataDTO MergeByExcelFirst(MetaDataDefinition apiMetadataList, ExcelBasicMetaData excelBasicData, RangeNameMerger rangeNameMerger)
        {
            var excelMetaDTO = new ExcelMetaDataDTO();
            foreach (var excelBasicMetaData in excelBasicData.MetaDataFields)
            {
                var fname = excelBasicMetaData.PropertyName.FullName();
                if (!string.IsNullOrWhiteSpace(fname))
                {
                    if (apiMetadataList.Contains(fname))
                    {
                        var apiMetaData = apiMetadataList[fname];
                        var metadata = rangeNameMerger.MergeMetaData(excelBasicMetaData, apiMetaData);
                        // Fields of type ChildList are merged but never added as ranges.
                        if (metadata != null && apiMetaData.PropertyType != PropertyType.ChildList)
                        {
                            excelMetaDTO.Add(metadata);
                        }
                    }
                    else
                    {
                        throw new Exception("Property not found for Excelerator level property:" + excelBasicMetaData.PropertyName.FullName());
                    }
                }
            }
            return excelMetaDTO;
        }
        /// <summary>
        /// Keeps each group that a range names, plus all of that group's ancestors. It follows
        /// ParentGroup one level per pass until a pass finds no parents.
        /// </summary>
        private List<ExcelDisplayGroup> CleanUpGroupsFromRanges(ExcelDisplayGroupList sourceGroups, List<ExcelMetaDataField> ranges)
        {
            // For example, if ranges use only group C, with C under B and B under A, the passes
            // collect C, then B, then A.
            var grpsStr = ranges.Select(x => x.ExcelData.DisplayGroup).Distinct().ToList();
            var grps = sourceGroups.Where(x => grpsStr.Contains(x.ID)).ToList();
            var usedGroups = new List<ExcelDisplayGroup>();
            do
            {
                foreach (var excelDisplayGroup in grps)
                {
                    // Groups are compared by ID, with null treated as empty, so a group reached
                    // twice is kept once.
                    if (usedGroups.Where(x => (x.ID ?? "") == (excelDisplayGroup.ID ?? "")).Count() <= 0)
                    {
                        usedGroups.Add(excelDisplayGroup);
                    }
                }


                var copyParents = new List<ExcelDisplayGroup>(grps);
                grps = sourceGroups.Where(x => copyParents.Where(pg => (pg.ParentGroup ?? "") == (x.ID ?? "")).Count() > 0).ToList();
            } while (grps.Count > 0);
            var origGroupIDs = sourceGroups.Select(x => x.ID).ToList();
            // The result follows the order of sourceGroups, so the example above yields A, B, C.
            usedGroups = usedGroups.OrderBy(x => origGroupIDs.IndexOf(x.ID)).ToList();
            return usedGroups;
        }
        /// <summary>
        /// Builds a "Mirror Download" branch of groups for ranges flagged AddMirrorDownload, and
        /// adds a download copy of each writable flagged range.
        /// </summary>
        private void AddDownloadRangesAndGroups(ExcelMetaDataDTO excelMetaDTO, ExcelBasicMetaData excelBasicMetaData)
        {
            // Taken before any copies are added, so the new download fields are not regrouped
            // below.
            var mirrorDownloadRgs = excelMetaDTO.Where(x => x.IsReadonly).ToList();
            var downloadWriteRgs = excelMetaDTO.Where(x => x.ExcelData.AddMirrorDownload).ToList();
            if (downloadWriteRgs.Count == 0)
            {
                return;
            }

            // Only the groups of flagged ranges and their ancestors get download copies.
            var usedGroups = CleanUpGroupsFromRanges(excelBasicMetaData.GroupHeadingsList, downloadWriteRgs);

            if (usedGroups.Count > 0)
            {
                excelMetaDTO.ExcelGroupHeadingsList.Add(new ExcelDisplayGroup("MainDownloadGroup", "Mirror Download", "",
            "Holds download only ranges that mirror some updatable ranges.  "
            + "Some ranges are download versions of writeable ranges.  "
            + "These download ranges can be used to build formula based on old values in the writeable range"));
                foreach (var excelDisplayGroup in usedGroups)
                {
                    excelMetaDTO.ExcelGroupHeadingsList.Add(CreateDownloadGroup(excelDisplayGroup));
                }
                foreach (var mirrorDownload in mirrorDownloadRgs)
                {
                    // Existing read-only ranges move to the download form of their group only when
                    // a download branch was created.
                    mirrorDownload.ExcelData.DisplayGroup = ExcelMetaDataField.DownloadOnlyGroupName(mirrorDownload.ExcelData.DisplayGroup);
                }
            }
            // Read-only flagged ranges are already download ranges and get no copy. This step runs
            // even when no groups were found.
            foreach (var downloadWrite in downloadWriteRgs.Where(x => !x.IsReadonly))
            {
                excelMetaDTO.Add(downloadWrite.AddDownloadMetaDataField());
            }
        }

        /// <summary>
        /// Keeps the hierarchy in the download branch. A top-level group hangs under
        /// MainDownloadGroup, and a child group hangs under the download copy of its parent, e.g.
        /// parent "Sales" becomes "SalesDownload".
        /// </summary>
        private ExcelDisplayGroup CreateDownloadGroup(ExcelDisplayGroup sourceGroup)
        {
            var downloadGroup = new ExcelDisplayGroup(string.Format(DownloadRangeFormat, sourceGroup.ID), sourceGroup.Description);
            if (string.IsNullOrWhiteSpace(sourceGroup.ParentGroup))
            {
                downloadGroup.ParentGroup = "MainDownloadGroup";
            }
            else
            {
                downloadGroup.ParentGroup = string.Format(DownloadRangeFormat, sourceGroup.ParentGroup);
            }
            return downloadGroup;
        }
    }
}
