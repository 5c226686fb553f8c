using System.Collections.Generic;
using System.Linq;
using Prilelia.API.Types.MetaData;
using Prilelia.DTO.Base;
using Prilelia.Excelerator.Types.Exceptions;
using Prilelia.Excelerator.Types.MetaData;

namespace Prilelia.Excelerator.Types.Ranges
{
    /// <summary>
    /// Holds the state of one scan of a sheet: which ranges exist and how many cells each one has,
    /// the size of each transaction group, and the warnings found along the way.
    /// </summary>
    public class RangeGroupStatusDTO
    
    {
        private ExcelMetaDataDTO _excelMetaData;

        /// <summary>
        /// This is a read-only copy of the meta-data provided from the start
        /// </summary>
        public ExcelMetaDataDTO ExcelMetaData
        {
            get => _excelMetaData;

            private set => _excelMetaData = value;
        } 

        /// <summary>
        /// Sets the meta-data copy
        /// </summary>
        /// <param name="metaDataDto"></param>
        public void SetExcelMetaData(ExcelMetaDataDTO metaDataDto)
        {
            // Only stores the reference; RangeExistsWithTag reads it, so this must be called first
            // or that method throws on null.
            ExcelMetaData = metaDataDto;
        }

        /// <summary>
        /// List of Validation Errors found in Scan Integrity Work
        /// </summary>
        private List<ErrorMessageDTO> _validationErrors { get; set; }

        /// <summary>
        /// This is the Group container
        /// </summary>
        private Dictionary<int, int> _groupSizes;

        /// <summary>
        /// List of validation errors
        /// </summary>
        public List<ErrorMessageDTO> ValidationErrors
        {
            get
            {
                if (_validationErrors == null)
                {
                    _validationErrors = new List<ErrorMessageDTO>();
                }

                return _validationErrors;
            }
        }

        /// <summary>
        /// Largest Range Size in all the groups
        /// </summary>
        public int LargestRangeSize { get; set; }
     
        /// <summary>
        /// Gets the Dictionary of Groups and sizes
        /// </summary>
        public Dictionary<int, int> GroupSizes
        {
            get
            {
                if (_groupSizes == null)
                {
                    _groupSizes = new Dictionary<int, int>();
                }

                return _groupSizes;
            }
        }

        /// <summary>
        /// This is the Range Status container (or at least an initial version)
        /// </summary>
        private RangeStatusList _statusList;

        /// <summary>
        /// List of Rangesize and whether header.
        /// </summary>
        public RangeStatusList StatusList
        {
            get
            {
                if (_statusList == null)
                {
                    _statusList = new RangeStatusList();
                }

                return _statusList;
            }
        }

        /// <summary>
        /// This will hold all of the discontinued ranges that exist on a sheet when it is being scanned.
        /// To store remove / replace information for retrieval by the view.
        /// </summary>
        protected List<DiscontinuedProperty> _discontinuedPropertiesFound { get; set; }

        /// <summary>
        ///     Access to the repurposed ranges that exist on a sheet when it is being uploaded.
        ///     To store remove / replace information for retrieval by the view.
        /// </summary>
        public List<DiscontinuedProperty> DiscontinuedPropertiesFound => _discontinuedPropertiesFound ?? (_discontinuedPropertiesFound = new List<DiscontinuedProperty>());

        /// <summary>
        /// This method will return a multiline range that is present to aid with issuing multiline warnings.  Only 
        /// one should be present (else easier just to use the property named *Ref).  Returns null if no 
        /// multiline present
        /// </summary>
        /// <returns></returns>
        public PropertyName GetMultiLinePresentRange()
        {
            // Takes the first group with more than one cell, then returns the first range of
            // exactly that size. Returns null when every group is single-cell or no range matches
            // the size.
            var multiLineGrps = GroupSizes.Where(x => x.Value > 1);
            if (multiLineGrps.Any())
            {
                var matchingRanges = StatusList.Where(x => x.RangeSize == multiLineGrps.First().Value);
                if (matchingRanges.Any())
                {
                    return matchingRanges.First().PropertyName;
                }
            }
            return null;
        }

        /// <summary>
        /// Determine whether any Range with tag exists on the spreadsheet
        /// </summary>
        /// <param name="tags"></param>
        /// <returns></returns>
        public bool RangeExistsWithTag(params RangeTags[] tags)
        {
            //  Find existing names on sheet that are being sent to server.
            var rangesOnSheet = StatusList.Select(x => x.PropertyName.FullName());

            // Keeps only metadata whose range is in StatusList, then matches on any shared tag.
            // Fields with null Tags never match.
            return ExcelMetaData.Where(x => rangesOnSheet.Contains(x.PropertyName.FullName())).Any(x =>
                x.ExcelData.Tags != null && x.ExcelData.Tags.Intersect(tags).Any());
        }

        /// <summary>
        /// Determine whether a range against a dto exists
        /// </summary>
        /// <typeparam name="T"></typeparam>
        /// <param name="expression"></param>
        /// <returns></returns>
        public bool PropertyExists<T>(System.Linq.Expressions.Expression<System.Func<T, object>> expression)
        {
            // Presence is a lookup on the property's full name, the same key RangeStatusList uses.
            return StatusList.Contains(ExUtils.GetFullPropertyName(expression));
        }

        /// <summary>
        /// Determine whether a child propertyfrom a parent exists in the spreadseet
        /// </summary>
        /// <typeparam name="Parent"></typeparam>
        /// <typeparam name="Child"></typeparam>
        /// <param name="childExp"></param>
        /// <param name="childmemExp"></param>
        /// <returns></returns>
        public bool PropertyExistsOnChild<Parent, Child>(System.Linq.Expressions.Expression<System.Func<Parent, object>> childExp, System.Linq.Expressions.Expression<System.Func<Child, object>> childmemExp)
        {
            string childex = ExUtils.GetMemberName(childmemExp);
            // Builds the parent-to-child path so that the full name matches how child ranges are
            // keyed.
            var childPathExpression = ExUtils.CreateExpression<Parent, Child>(childExp, childex);
            return StatusList.Contains(ExUtils.GetFullPropertyName(childPathExpression));
        }
        
        /// <summary>
        /// Determine whether a range against a dto exists
        /// </summary>
        /// <param name="propertyName"></param>
        /// <returns></returns>
        public bool PropertyExists(PropertyName propertyName)
        {
            return StatusList.Contains(propertyName.FullName());
        }

        /// <summary>
        /// Determine whether a range against a dto exists
        /// </summary>
        /// <param name="propertyName"></param>
        /// <returns></returns>
        public bool PropertyExists(string propertyName)
        {
            return StatusList.Contains(propertyName);
        }

        /// <summary>
        /// So that we don't put to server twice.
        /// </summary>
        protected bool InternalIsSetRangesDone;

        /// <summary>
        ///     So that we don't put to server twice, client calls this.  Not Customisable
        /// </summary>
        protected bool IsSetRangesDone => InternalIsSetRangesDone;

        /// <summary>
        /// Remove a property if it exists May 2015, we now need to share this method
        /// Removed protected
        /// </summary>
        /// <param name="rangeGroupStatusDTO">List of ranges to check and delete</param>
        /// <param name="propertyName"></param>
        public void SetRangeNotExists(RangeGroupStatusDTO rangeGroupStatusDTO, PropertyName propertyName)
        {
            // The check is made on the DTO passed in, not on this instance; removing a name that
            // is absent does nothing.
            if (rangeGroupStatusDTO.PropertyExists(propertyName))
            {
                rangeGroupStatusDTO.StatusList.Remove(propertyName.FullName());
            }
        }

        
        /// <summary>
        /// Check Range Sizes conform to the meta-data definition.  This works by helping adds metaData to the SizesList
        ///     
        /// </summary>
        public List<ErrorMessageDTO> CheckRangeSizes(ExcelMetaDataDTO exMetaDataDTO)
        {
            // Both kinds of warning are returned. Warnings from CheckTransactionLevelRangeSizes go
            // into ValidationErrors instead.
            var warnings = new List<ErrorMessageDTO>();

            //Get the Group sizes
            GroupSizes.Clear();

            // -1 marks "no group seen yet", so the first multi-line group is never compared with
            // anything.
            long previousSize = -1;
            LargestRangeSize = 0;

            // So for a given TransactionLevel of RangeStatus 
            // we need to check to see whether or not it has the same size as the UsedAsHeader status. 
            var rangesWithPossibleMismatchSize = from rngAtt in StatusList
                                           let possArray = GetPossibleRowsToAdd(exMetaDataDTO, rngAtt.PropertyName.FullName())
                                           select new { rngAtt, possRangeSizes = possArray } into x
                                           select new { x, rngSize = x.rngAtt.RangeSize } into x
                                           select new { x, exMeta = exMetaDataDTO[x.x.rngAtt.PropertyName.FullName()] } into x
                                           where !x.exMeta.IsSublist && !x.x.x.possRangeSizes.Contains(x.x.rngSize)
                                           select new
                                                  {
                                                      rngAtt = x.x.x.rngAtt,
                                                      rangeSize = x.x.rngSize,
                                                      context = (string.IsNullOrWhiteSpace(x.exMeta.ExcelData.Description) ? x.exMeta.Description : x.exMeta.ExcelData.Description)
                                                                + (x.exMeta.ExcelData.SpecialProperties == ExcelSpecialProperties.IsDownloadOnly ? "(Download Only)" : string.Empty)
                                                  };

            warnings.AddRange(rangesWithPossibleMismatchSize.Select(x =>
                                                                    {
                                                                        WarningMessageDTO newWarn = new WarningMessageDTO()
                                                                                                    {
                                                                                                        MessageId = "TransactionLevelDifferentSizes",
                                                                                                        Description = "Range " + x.rngAtt.PropertyName.Name + " has a different size from another detail size ranges.",
                                                                                                        Context = x.context
                                                                                                    };
                                                                        return newWarn;
                                                                    }));

            //do in reverse order to order the groupsizes appropriately
            for (var i = exMetaDataDTO.TransactionGroups.Count - 1; i >= 0; i += -1)
            {
                GroupMetaData gd = exMetaDataDTO.TransactionGroups[i];
                int groupSize = CheckTransactionLevelRangeSizes(exMetaDataDTO, gd.TypeName);
                // Add throws if the same key is added twice; the Clear above makes reruns work.
                GroupSizes.Add(i, groupSize);

                // Groups of size 1, or -1 for no ranges, are never compared. A size-1 group does
                // not overwrite previousSize below; -1 does, so the multi-line group that follows
                // it is not checked.
                if (groupSize > 1)
                {
                    //There needs to be consistency only with multi-line ranges
                    if (groupSize != previousSize && previousSize != -1)
                    {
                        var newWarn = new WarningMessageDTO()
                                      {
                                          MessageId = "RangeStatusDifferentSizesInGroup",
                                          Description =
                                              $"Ranges must either be a single cell or the same number of cells.  Group {gd.Description} size {groupSize} is different from higher group size {previousSize}",
                                          Context = "Different size of ranges"
                                      };
                        warnings.Add(newWarn);
                    }
                }
                if (groupSize > LargestRangeSize)
                {
                    LargestRangeSize = groupSize;
                }

                if (groupSize != 1)
                {
                    previousSize = groupSize;
                }
            }

            return warnings;
        }

        /// <summary>
        /// Determine the possible rows (if applicable) that can be added if a single range is being used
        /// </summary>
        /// <param name="exMetaData"></param>
        /// <param name="propertyFullName"></param>
        /// <returns></returns>
        public List<int> GetPossibleRowsToAdd(ExcelMetaDataDTO exMetaData, string propertyFullName)
        {
            // The indexer lookup is assumed to find every name in StatusList.
            var metaData = exMetaData[propertyFullName];

            if (metaData.IsSublist)
            {
                return new List<int>();
            }

            if (metaData.ExcelData.HeaderDetailIndicator == HeadDetailInd.None)
            {
                return new List<int> {1};
            }

            var myList = new List<int>();

            if (StatusList.Any(x => x.RangeSize > 1))
            {
                var multiRowStatus = StatusList.FirstOrDefault(x => x.RangeSize > 1);
                myList.Add(multiRowStatus.RangeSize);
            }

            if (!myList.Contains(1))
            {
                myList.Add(1);
            }

            return myList;
        }

        /// <summary>
        /// Checks the sizes of all ranges in this group to make sure they are consistent.
        /// </summary>
        /// <param name="exMetaDataDTO"></param>
        /// <param name="dtoType"></param>
        /// <returns></returns>
        protected int CheckTransactionLevelRangeSizes(ExcelMetaDataDTO exMetaDataDTO, string dtoType)
        {
            int size = -1;
            string previousName = string.Empty;

            bool hasRange = false;
            bool isOnlyHeaderAndHeader = false;
            foreach (var item in StatusList)
            {
                ExcelMetaDataField meta =
                    exMetaDataDTO[item.PropertyName.FullName()];

                if (meta.BaseDTOType == dtoType)
                {
                    if ((meta.ExcelData.HeaderDetailIndicator != HeadDetailInd.None))
                    {
                        if (!meta.IsSublist) //Sublists don't have a RangeStatus object
                        {
                            var sz = item.RangeSize;

                            // A single cell is taken as the header when the field allows it, and
                            // it is left out of the size comparison.
                            if (meta.ExcelData.CanBeHeader && sz == 1)
                            {
                                isOnlyHeaderAndHeader = true; //we know this to be header (as it is possible to be a header)
                            }
                            else
                            {
                                // Each range is compared only with the range just before it, so a
                                // run of three sizes can produce two warnings.
                                if (size != -1 && size != sz)
                                {
                                    var inconsistentSizes = new WarningMessageDTO
                                                                         {
                                                                             MessageId = "TransactionLevelDifferentSizes",
                                                                             Description = "Range " + item.PropertyName.Name + " and " + previousName + " have the same transaction level but have different sizes",
                                                                             Context = (string.IsNullOrWhiteSpace(meta.ExcelData.Description) ? meta.Description : meta.ExcelData.Description)
                                                                                       + (meta.ExcelData.SpecialProperties == ExcelSpecialProperties.IsDownloadOnly ? "(Download Only)" : string.Empty)
                                                                         };

                                    ValidationErrors.Add(inconsistentSizes);
                                }
                                previousName = meta.RangeName;
                                size = sz;
                                hasRange = true; //Only ranges that are not just "Header" -- shows that at least one range can be off > than 1 size.
                            }
                        }
                    }
                }
            }

            if (isOnlyHeaderAndHeader && !hasRange)
            {
                return 1;
            }
            return size;
        }

        /// <summary>
        /// Determine the number of exlcel rows that the propertyName would cover with (consideration for the block definition).  NOTE: only Looks for properties of the same type
        /// </summary>
        public int GetRangeSizeOfSameType(ExcelMetaDataDTO exMetaDataDTO, PropertyName propertyName)
        {
            // Shares the side effect of appending mismatch warnings to ValidationErrors; repeated
            // calls add duplicate warnings.
            return this.CheckTransactionLevelRangeSizes(exMetaDataDTO, propertyName.DTOType);
        }
    }
}
