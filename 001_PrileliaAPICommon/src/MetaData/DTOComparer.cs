using Prilelia.API.Types;
using Prilelia.API.Types.MetaData;
using Prilelia.DTO.Base;
using Prilelia.DTO.Base.Attributes;
using Microsoft.VisualBasic.CompilerServices;
using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;
using System.Reflection;

namespace Prilelia.API.Common.MetaData
{
    //
    // Summary:
    //     Comparer class that compares a DTO A with DTO B and finds all the differences
    //     or discrepancies.
    //
    // Type parameters:
    //   T:
    //     The type of the DTO.
    public class DTOComparer<T> : DTOComparer, IDTOComparer<T>, IDTOComparer
    {
        //
        // Summary:
        //     Compares both DTO instances and return the difference found between them.
        //
        // Parameters:
        //   dtoExisting:
        //     The existing dto.
        //
        //   dtoNew:
        //     The new dto.
        //
        // Returns:
        //     DTOCompareResults.
        public DTOCompareResults CompareDTO(T dtoExisting, T dtoNew)
        {
            // The path starts with the runtime type name of dtoNew, so a null dtoNew throws here.
            // JoinedPropName leaves out element 0 of this path.
            return CompareDTO<T>(dtoExisting, dtoNew, new List<string> { dtoNew.GetType().Name });
        }

        //
        // Summary:
        //     Compares both DTO instances and return the difference found between them.
        //
        // Parameters:
        //   dtoExisting:
        //     The existing dto.
        //
        //   dtoNew:
        //     The new dto.
        //
        //   extraInfo:
        //     Information string to append.
        //
        // Returns:
        //     DTOCompareResults.
        public DTOCompareResults CompareDTO(T dtoExisting, T dtoNew, string extraInfo)
        {
            // extraInfo goes in at index 0, ahead of the type name. JoinedPropName therefore
            // leaves out extraInfo and keeps the type name.
            return CompareDTO<T>(dtoExisting, dtoNew, new List<string> { extraInfo, dtoNew.GetType().Name });
        }
    }

    //
    // Summary:
    //     Comparer class that compares a DTO A with DTO B and finds all the differences
    //     or discrepancies.
    public class DTOComparer : IDTOComparer
    {
        /// <summary>
        /// These counters are instance fields that grow across every CompareDTO call on the same
        /// comparer. Nothing shown here resets them.
        /// </summary>
        private int _differencesCount;
        private int _differencesIgnored;

        //
        // Summary:
        //     A reference to the PropsAndAttributesCache instance that this class uses.
        protected PropsAndAttributesCache PropsAndAttributesCache = new PropsAndAttributesCache();

        //
        // Summary:
        //     Events that are fired when specific stages of the comparison occur.
        //
        // Returns:
        //     Defines methods to be called when a found different value is found.
        public DifferentValueFoundDelegate DifferentValueAction { get; set; }
        //
        // Summary:
        //     Events that are fired when specific stages of the comparison occur.
        //
        // Returns:
        //     Defines methods to be called when a found different value is found.
        public ComparisonDelegate CompareArrayAction { get; set; }
        //
        // Summary:
        //     Events that are fired when specific stages of the comparison occur.
        //
        // Returns:
        //     Defines methods to be called when a found different value is found.
        public ComparisonDelegate CompareListAction { get; set; }
        //
        // Summary:
        //     Events that are fired when specific stages of the comparison occur.
        //
        // Returns:
        //     Defines methods to be called when a found different value is found.
        public ComparisonDelegate ComparePropertyAction { get; set; }
        //
        // Summary:
        //     Gets or sets a flag to indicate whether the DTO comparer should compare all
        //     properties even if they do NOT have a DTOFieldAttribute.
        //
        // Returns:
        //     Returns a boolean status that is True if it should compare all properties, false
        //     if it should skip properties that dont have the DTOFieldAttribute.
        public bool AllProperties { get; set; }
        //
        // Summary:
        //     Gets or sets a flag to indicate whether the DTO comparer should merge data from
        //     dtoExisting to the dtoNew.
        //
        // Returns:
        //     Returns a boolean status that is True if it should merge data, False if it should
        //     ignore missing data/ value (default).
        public bool MergeData { get; set; }
        //
        // Summary:
        //     Gets or sets if the DTO comparer should stop after the first difference is found.
        //
        // Returns:
        //     Returns a boolean status that is flag on whether to stop on first difference.
        //     True if it should, else False;
        public bool StopOnFirstDifference { get; set; }
        //
        // Summary:
        //     Gets or sets a list of property names to ignore.
        //
        // Returns:
        //     The list of ignored properties.
        //
        // Remarks:
        //     If the DTO property name is in this list, it will be skipped from the comparison.
        //     Therefore no differences will be flagged on this property.
        public List<string> IgnoreProperties { get; set; }
        //
        // Summary:
        //     Compares both DTO instances and return the difference found between them.
        //
        // Parameters:
        //   dtoExisting:
        //     The existing dto.
        //
        //   dtoNew:
        //     The new dto.
        //
        // Returns:
        //     DTOCompareResults.
        public DTOCompareResults CompareDTO(object dtoExisting, object dtoNew)
        {
            // The path starts with the runtime type name of dtoNew, so a null dtoNew throws here.
            return CompareDTO<object>(dtoExisting, dtoNew, new List<string> { dtoNew.GetType().Name });
        }

        //
        // Summary:
        //     Compares both DTO instances and return the difference found between them.
        //
        // Parameters:
        //   dtoExisting:
        //     The existing dto.
        //
        //   dtoNew:
        //     The new dto.
        //
        //   extraInfo:
        //     Information string to append.
        //
        // Returns:
        //     DTOCompareResults.
        public DTOCompareResults CompareDTO(object dtoExisting, object dtoNew, string extraInfo)
        {
            // extraInfo goes in at index 0, ahead of the type name.
            return CompareDTO<object>(dtoExisting, dtoNew, new List<string> { extraInfo, dtoNew.GetType().Name });
        }

        //
        // Summary:
        //     Compares both DTO instances and return the difference found between them.
        //
        // Parameters:
        //   dtoExisting:
        //     The existing dto.
        //
        //   dtoNew:
        //     The new dto.
        //
        //   objectStack:
        //     List of strings, path to current node being compared.
        //
        // Type parameters:
        //   T:
        //     Type of the object to compare.
        //
        // Returns:
        //     DTOCompareResults.
        public virtual DTOCompareResults CompareDTO<T>(T dtoExisting, T dtoNew, List<string> objectStack)
        {
            // Each call gets a new results object, so differences from earlier calls are never
            // carried over.
            DTOCompareResults results = new DTOCompareResults();
            
            InternalCompareDTO(results, dtoExisting, dtoNew, objectStack);
            
            return results;
        }

        //
        // Summary:
        //     Function to check if an attribute is to be processed based on various flags.
        //     See remarks for exceptions.
        //
        // Parameters:
        //   dtoAttr:
        //     The DTO attribute that is being processed.
        //
        //   isArray:
        //     Flag to indicate if we're processing with Array logic.
        //
        // Returns:
        //     True is returned if the attribute is to be processed, else False.
        //
        // Remarks:
        //     It will return False when: <ul> <li>dto attr is NoChange</li> <li>dto attr is
        //     IsCollection</li> <li>dto attr is Id</li> <li>dto attr is Class</li> <li>property
        //     is an array</li> </ul>
        protected bool ProcessThisAttr(DTOFieldAttribute dtoAttr, bool isArray)
        {
            // Only a plain field with none of the NoChange, IsCollection, Class or Id flags, and
            // not an array, gets a direct value comparison. A NoChange field matches none of the
            // branches in InternalCompareDTO, so it is skipped entirely.
            return !dtoAttr.SpecialProperties.HasFlag(SpecialProperties.NoChange) &&
                    !dtoAttr.SpecialProperties.HasFlag(SpecialProperties.IsCollection) &&
                    !dtoAttr.SpecialProperties.HasFlag(SpecialProperties.Class) &&
                    !dtoAttr.SpecialProperties.HasFlag(SpecialProperties.Id) &&
                    !isArray;
        }

        //
        // Summary:
        //     Determines if the properties referenced in this instance of PropsAndAttributesDTO
        //     shouldnt be compared.
        //
        // Parameters:
        //   propAttrInf:
        //     Props and Attributes DTO.
        //
        // Returns:
        //     True if the property shouldnt be compared, else False.
        //
        // Remarks:
        //     Override this function when a subclass is implemented.
        protected virtual bool DoNotCompare(PropsAndAttributesDTO propAttrInf)
        {
            // The base class compares every property. A subclass returns true here to drop a
            // property before any other rule is applied.
            return false;
        }

        //
        // Summary:
        //     Called from the CompareDTO method, this method just does the final comparison
        //     stage.
        //
        // Parameters:
        //   compareResults:
        //     The results from the comparison.
        //
        //   dtoExisting:
        //     The existing dto.
        //
        //   dtoNew:
        //     The new dto.
        //
        //   objectStack:
        //     List of strings, path to current node being compared.
        //
        // Type parameters:
        //   T:
        //     Type of the object being compared.
        //
        // Remarks:
        //     Override this function to provide the comparison stage required by the subclass.
        protected virtual void InternalCompareDTO<T>(DTOCompareResults compareResults, T dtoExisting, T dtoNew, List<string> objectStack)
        {
            // Properties come from the runtime type of dtoExisting, so a null dtoExisting throws.
            // dtoNew must expose the same properties.
            foreach (PropsAndAttributesDTO propAttrInf in PropsAndAttributesCache.GetCachedProperties(dtoExisting.GetType()))
            {
                PropertyInfo propInfo = propAttrInf.PropInfo;
                if (DoNotCompare(propAttrInf))
                {
                    continue;
                }
                // A property without a DTOFieldAttribute is compared as a simple value only when
                // AllProperties is set. Otherwise it is skipped.
                if (propAttrInf.DTOFieldAttr == null && AllProperties)
                {
                    CompareProperty(compareResults, dtoExisting, dtoNew, objectStack, propAttrInf);
                    continue;
                }
                if (propAttrInf.DTOFieldAttr == null)
                {
                    continue;
                }
                DTOFieldAttribute dtoFieldAttribute = propAttrInf.DTOFieldAttr;
                // This copy lets the Class branch add its property name without changing the path
                // seen by later sibling properties.
                var childObjectStack = new List<string>(objectStack);
                bool isArray = dtoFieldAttribute is DTOFieldArrayAttribute;
                // A property flagged Deleted skips the value comparison. Unless it also carries
                // Class, IsCollection or Id, it is not compared at all.
                if (ProcessThisAttr(dtoFieldAttribute, isArray) && !dtoFieldAttribute.SpecialProperties.HasFlag(SpecialProperties.Deleted))
                {
                    CompareProperty(compareResults, dtoExisting, dtoNew, objectStack, propAttrInf);
                }
                else if (isArray)
                {
                    CompareArray(compareResults, dtoExisting, dtoNew, objectStack, propAttrInf);
                }
                else if (dtoFieldAttribute.SpecialProperties.HasFlag(SpecialProperties.Class))
                {
                    object existingValue = propInfo.GetValue(dtoExisting, null);
                    object newValue = propInfo.GetValue(dtoNew, null);
                    childObjectStack.Add(propInfo.Name);
                    // Only one side being null is reported with the placeholder text "Not
                    // nothing", and nothing is compared below it. Both null is not a difference.
                    if (existingValue == null && newValue != null)
                    {
                        DifferentValueFound(null, "Not nothing", propAttrInf, childObjectStack, compareResults.Differences);
                    }
                    if (existingValue != null && newValue == null)
                    {
                        DifferentValueFound("Not nothing", null, propAttrInf, childObjectStack, compareResults.Differences);
                    }
                    if (existingValue != null && newValue != null)
                    {
                        // This recurses with the extended path. Differences in nested objects go
                        // into the same results.
                        InternalCompareDTO(compareResults, existingValue, newValue, childObjectStack);
                    }
                }
                else if (dtoFieldAttribute.SpecialProperties.HasFlag(SpecialProperties.IsCollection))
                {
                    CompareList(compareResults, dtoExisting, dtoNew, objectStack, propAttrInf);
                }
                else if (dtoFieldAttribute.SpecialProperties.HasFlag(SpecialProperties.Id))
                {
                    // A property flagged Id goes through the same list comparison as a collection,
                    // so it must hold an ICollection.
                    CompareList(compareResults, dtoExisting, dtoNew, objectStack, propAttrInf);
                }
                // This check runs after each property. A nested call only returns from its own
                // level, and the outer loop then stops after the property that contains it.
                if (StopOnFirstDifference && compareResults.Differences.Count > 0)
                {
                    return;
                }
            }
        }

        //
        // Summary:
        //     Function to use forn standard Simple propertyu comparisons.
        //
        // Parameters:
        //   results:
        //     The comparison results object to have the differences added to.
        //
        //   dtoExisting:
        //     The existing dto.
        //
        //   dtoNew:
        //     The new dto.
        //
        //   objectStack:
        //     List of strings, path to current node being compared.
        //
        //   propAttrInf:
        //     Props and Attributes Info.
        //
        // Type parameters:
        //   T:
        //     Type of the dto's.
        protected virtual void CompareProperty<T>(DTOCompareResults results, T dtoExisting, T dtoNew, List<string> objectStack, PropsAndAttributesDTO propAttrInf)
        {
            // When set, the custom action fully replaces the default comparison, including the
            // merge.
            if (ComparePropertyAction != null)
            {
                ComparePropertyAction(results, dtoExisting, dtoNew, objectStack, propAttrInf);
                return;
            }
            PropertyInfo propInfo = propAttrInf.PropInfo;
            // Both values go through VB Conversions.ToString, so numbers and dates are compared as
            // text formatted for the current culture.
            string existingValue = Conversions.ToString(propInfo.GetValue(dtoExisting, null));
            string newValue = Conversions.ToString(propInfo.GetValue(dtoNew, null));
            // This copy is needed because each handler appends the property name to the list it
            // receives.
            var tempObjStack = new List<string>(objectStack);
            ComparePropertyValues(existingValue, newValue, propInfo, () => MissingValueFound(existingValue, newValue, propAttrInf, tempObjStack, results.Differences), () => DifferentValueFound(existingValue, newValue, propAttrInf, tempObjStack, results.Differences), () =>
            {
                // The merge writes back the original existing value object.
                MergeValue(propAttrInf.PropInfo, dtoNew, propInfo.GetValue(dtoExisting, null));
                MergedValueFound(existingValue, propAttrInf, tempObjStack, results.MergedItems);
            });
        }

        //
        // Summary:
        //     Function to perform comparison of two basic properties.
        //
        // Parameters:
        //   existingValue:
        //     The existing value.
        //
        //   newValue:
        //     The new value.
        //
        //   propInf:
        //     Property info.
        //
        //   missingFoundFunc:
        //     A function delegate for when a missing value is found.
        //
        //   differenceFoundFunc:
        //     A function delegate for when a difference is found.
        //
        //   mergeFunc:
        //     A function delegate for merging the data between two DTO objects.
        //
        // Remarks:
        //     Use this function to decouple the function to compare two property values, from
        //     the various functions that notify when differences are found.  e.g. they may report
        //     different outcomes on what to do on a particular difference.  For example, one
        //     could just flag a difference, another could flag a difference and update the existing
        //     value.
        protected void ComparePropertyValues(object existingValue, object newValue, PropertyInfo propInf, Action missingFoundFunc, Action differenceFoundFunc, Action mergeFunc)
        {
            // Nullable<T> and any other generic property type are judged by their first type
            // argument, so int? is treated as int.
            Type type = propInf.PropertyType;
            if (propInf.PropertyType.IsGenericType)
            {
                type = propInf.PropertyType.GetGenericArguments()[0];
            }
            if (type.Equals(typeof(string)))
            {
                // With MergeData set, a null new string always triggers the merge, even when the
                // existing value is also null.
                if (newValue == null)
                {
                    if (MergeData)
                    {
                        mergeFunc();
                    }
                    else if (existingValue != null)
                    {
                        missingFoundFunc();
                    }
                }
                else if ((existingValue != null && !string.IsNullOrWhiteSpace(existingValue.ToString()) || !string.IsNullOrWhiteSpace(newValue.ToString())) && !Operators.CompareString(existingValue?.ToString() ?? "", newValue.ToString() ?? "", false).Equals(0))
                {
                    differenceFoundFunc();
                }
            }
            else if (newValue == null)
            {
                // For non-string types a merge needs an existing value. When both sides are null
                // nothing is reported.
                if (MergeData && existingValue != null)
                {
                    mergeFunc();
                }
                else if (existingValue != null)
                {
                    missingFoundFunc();
                }
            }
            else if (type.Equals(typeof(double)) | type.Equals(typeof(decimal)))
            {
                if (existingValue != null && newValue != null)
                {
                    // Parsing uses the current culture. Text that does not parse throws instead of
                    // being reported as a difference.
                    if (!double.TryParse(existingValue.ToString(), out double dblEV))
                    {
                        throw new Exception("Unable to convert existing value " + existingValue.ToString() + " to double for property " + propInf.Name);
                    }
                    if (!double.TryParse(newValue.ToString(), out double dblNV))
                    {
                        throw new Exception("Unable to convert new value " + newValue.ToString() + " to double for property " + propInf.Name);
                    }
                    if (dblEV != dblNV)
                    {
                        if (existingValue != null)
                        {
                            // Both values are rounded with 8 passed as the digit count only after
                            // an exact mismatch. So 0.1+0.2 and 0.3 count as equal.
                            dblEV = Prilelia.API.Types.Utils.NewRound(dblEV, 8);
                            dblNV = Prilelia.API.Types.Utils.NewRound(dblNV, 8);
                        }
                        if (dblEV != dblNV)
                        {
                            differenceFoundFunc();
                        }
                    }
                }
            }
            else
            {
                // A null existing value is compared as "".
                string existingText = ((existingValue != null) ? existingValue.ToString() : null);
                if (existingText == null)
                {
                    existingText = "";
                }
                // For DateTime?, a null existing value and a new value whose text equals
                // DateTime.FromOADate(0) (30 Dec 1899, midnight) are treated as equal and not
                // reported.
                if (!Operators.CompareString(existingText, newValue.ToString() ?? "", false).Equals(0) && (!propInf.PropertyType.Equals(typeof(DateTime?)) || existingValue != null || Operators.CompareString(newValue.ToString() ?? "", DateTime.FromOADate(0.0).ToString() ?? "", false) != 0))
                {
                    differenceFoundFunc();
                }
            }
        }

        //
        // Summary:
        //     Function to update the property value to be a merged value.
        //
        // Parameters:
        //   propInf:
        //     The propInfo.
        //
        //   dtoNew:
        //     The new dto.
        //
        //   existingValue:
        //     The value to set on the property.
        //
        // Type parameters:
        //   T:
        //     The type of the dto's.
        //
        // Remarks:
        //     This function can be overriden in a subclass to change the behaviour.
        protected virtual void MergeValue<T>(PropertyInfo propInf, T dtoNew, object existingValue)
        {
            // This override point sets the property through reflection. The value must be
            // assignable to the property type or SetValue throws.
            propInf.SetValue(dtoNew, existingValue, null);
        }

        //
        // Summary:
        //     Function called when a difference is found in a standard property.
        //
        // Parameters:
        //   existingValue:
        //     Value in existing DTO.
        //
        //   newValue:
        //     Value in new DTO.
        //
        //   propAttrInf:
        //     Property Attributes information.
        //
        //   tempObjStack:
        //     The current object path stack.
        //
        //   diffList:
        //     The current differences list.
        protected virtual void DifferentValueFound(object existingValue, object newValue, PropsAndAttributesDTO propAttrInf, List<string> tempObjStack, List<DTOCompareResultItem> diffList)
        {
            // When set, the custom action replaces the default. The property name is then not
            // added to the path and the ignore list is not checked.
            if (DifferentValueAction != null)
            {
                DifferentValueAction(existingValue, newValue, propAttrInf, tempObjStack, diffList);
                return;
            }
            // This changes the list passed in. Callers hand over a copy when their own path must
            // stay unchanged.
            tempObjStack.Add(propAttrInf.PropInfo.Name);
            DifferenceFound(DTODifferenceType.NewValueNotEqualExistingValue, existingValue, newValue, propAttrInf, tempObjStack, diffList);
        }

        //
        // Summary:
        //     Function called when a difference is found in a standard property.
        //
        // Parameters:
        //   existingValue:
        //     Value in existing DTO.
        //
        //   newValue:
        //     Value in new DTO.
        //
        //   propAttrInf:
        //     Property Attributes information.
        //
        //   tempObjStack:
        //     The current object path stack.
        //
        //   diffList:
        //     The current differences list.
        protected virtual void MissingValueFound(object existingValue, object newValue, PropsAndAttributesDTO propAttrInf, List<string> tempObjStack, List<DTOCompareResultItem> diffList)
        {
            // This changes the list passed in, in the same way as DifferentValueFound.
            tempObjStack.Add(propAttrInf.PropInfo.Name);
            DifferenceFound(DTODifferenceType.MissingNewValue, existingValue, newValue, propAttrInf, tempObjStack, diffList);
        }

        //
        // Summary:
        //     Function called when the data is to be merged.
        //
        // Parameters:
        //   existingValue:
        //     Value in existing DTO.
        //
        //   propAttrInf:
        //     Property Attributes information.
        //
        //   tempObjStack:
        //     The current object path stack.
        //
        //   diffList:
        //     The current differences list.
        protected virtual void MergedValueFound(object existingValue, PropsAndAttributesDTO propAttrInf, List<string> tempObjStack, List<DTOCompareResultItem> diffList)
        {
            tempObjStack.Add(propAttrInf.PropInfo.Name);
            // A merge is recorded as MissingNewValue with a null new value, and it goes into the
            // list given as diffList. CompareProperty passes MergedItems here.
            DifferenceFound(DTODifferenceType.MissingNewValue, existingValue, null, propAttrInf, tempObjStack, diffList);
        }

        //
        // Summary:
        //     Function called when a difference is found, this will call the method/ delegate
        //     to handle the difference.
        //
        // Parameters:
        //   differenceType:
        //     Type of the DTO difference.
        //
        //   existingValue:
        //     Value in existing DTO.
        //
        //   newValue:
        //     Value in new DTO.
        //
        //   propAttrInf:
        //     Property Attributes information.
        //
        //   tempObjStack:
        //     The current object path stack.
        //
        //   diffList:
        //     The current differences list.
        protected virtual void DifferenceFound(DTODifferenceType differenceType, object existingValue, object newValue, PropsAndAttributesDTO propAttrInf, List<string> tempObjStack, List<DTOCompareResultItem> diffList)
        {
            // Ignoring matches on the bare property name at any depth. An ignored difference only
            // raises _differencesIgnored and is never added to the list.
            if (IgnoreProperties != null && IgnoreProperties.Contains(propAttrInf.PropInfo.Name))
            {
                _differencesIgnored++;
            }
            else
            {
                ProcessDifferenceFound(differenceType, existingValue, newValue, propAttrInf, tempObjStack, diffList);
            }
        }

        //
        // Summary:
        //     Function that is uses to add the difference to the differnence list and increase
        //     the count of differences.
        //
        // Parameters:
        //   differenceType:
        //     Type of the DTO difference.
        //
        //   existingValue:
        //     Value in existing DTO.
        //
        //   newValue:
        //     Value in new DTO.
        //
        //   propAttrInf:
        //     Property Attributes information.
        //
        //   tempObjStack:
        //     The current object path stack.
        //
        //   diffList:
        //     The current differences list.
        protected virtual void ProcessDifferenceFound(DTODifferenceType differenceType, object existingValue, object newValue, PropsAndAttributesDTO propAttrInf, List<string> tempObjStack, List<DTOCompareResultItem> diffList)
        {
            // The item gets the list it is handed. Callers build that list for the item before
            // passing it.
            var result = new DTOCompareResultItem(differenceType, existingValue, newValue, propAttrInf, tempObjStack);

            diffList.Add(result);
            // This counts differences that were recorded here. Ignored ones are counted
            // separately.
            _differencesCount++;
        }

        //
        // Summary:
        //     Function to perform a comparison on two collection properties.
        //
        // Parameters:
        //   results:
        //     The comparison results to have the difference added to.
        //
        //   dtoExisting:
        //     The existing dto.
        //
        //   dtoNew:
        //     The new dto.
        //
        //   objectStack:
        //     The current object path stack.
        //
        //   propAttrInf:
        //     Property Attributes information.
        protected virtual void CompareList(DTOCompareResults results, object dtoExisting, object dtoNew, List<string> objectStack, PropsAndAttributesDTO propAttrInf)
        {
            // When set, the custom action fully replaces the list comparison.
            if (CompareListAction != null)
            {
                CompareListAction(results, dtoExisting, dtoNew, objectStack, propAttrInf);
                return;
            }
            PropertyInfo propInfo = propAttrInf.PropInfo;
            // Both properties must hold an ICollection. A null one counts as no items, as in
            // CompareArray.
            ICollection existingValue = (ICollection)propInfo.GetValue(dtoExisting, null);
            ICollection newValue = (ICollection)propInfo.GetValue(dtoNew, null);
            var existingCount = existingValue?.Count ?? 0;
            var newCount = newValue?.Count ?? 0;
            // When the counts differ, a single CountMismatch is reported and no items are
            // compared. The name is added to a copy of the list passed in.
            if (existingCount != newCount)
            {
                var countObjStack = CreateTempStack(objectStack, propInfo.Name);
                DifferenceFound(DTODifferenceType.CountMismatch, existingCount, newCount, propAttrInf, countObjStack, results.Differences);
                return;
            }
            if (existingCount == 0)
            {
                return;
            }

            var index = 0;
            foreach (object childItem in existingValue)
            {
                if (index < newValue.Count)
                {
                    // Items are paired by position. Re-enumerating with Skip makes this quadratic
                    // in the list length.
                    object actualItem = newValue.OfType<object>().Skip(index).FirstOrDefault();
                    bool found = false;
                    // The suffix is 1-based. For example, the second item of Lines becomes
                    // "Lines_2".
                    objectStack.Add($"{propInfo.Name}_{(index + 1).ToString()}");
                    if (childItem.GetType().IsClass)
                    {
                        var count = objectStack.Count;
                        // Reference-type items are compared property by property. Their
                        // differences are reported under the current path.
                        InternalCompareDTO(results, childItem, actualItem, objectStack);
                        if (objectStack.Count > count)
                        {
                            found = true;
                        }
                    }
                    else
                    {
                        // The merge action is empty, so MergeData never fills in list items. The
                        // callbacks remove a path entry themselves and set found so that the entry
                        // is not removed a second time below.
                        ComparePropertyValues(childItem, actualItem, propInfo, () =>
                        {
                            MissingValueFound(childItem, actualItem, propAttrInf, new List<string>(objectStack), results.Differences);
                            found = true;
                            objectStack.RemoveAt(objectStack.Count - 1);
                        }, () =>
                        {
                            DifferentValueFound(childItem, actualItem, propAttrInf, new List<string>(objectStack), results.Differences);
                            found = true;
                            objectStack.RemoveAt(objectStack.Count - 1);
                        }, () =>
                        {
                        });
                    }
                    
                    // This drops the "Name_n" entry so the next item starts from the same path.
                    if (!found)
                    {
                        objectStack.RemoveAt(objectStack.Count - 1);
                    } 
                }
                index++;
            }
        }

        //
        // Summary:
        //     Function to perform the comparision on a property DTO array item.
        //
        // Parameters:
        //   results:
        //     The comparison results to have the difference added to.
        //
        //   dtoExisting:
        //     The existing dto.
        //
        //   dtoNew:
        //     The new dto.
        //
        //   objectStack:
        //     The current object path stack.
        //
        //   propInfAttr:
        //     Property Attributes information.
        protected virtual void CompareArray(DTOCompareResults results, object dtoExisting, object dtoNew, List<string> objectStack, PropsAndAttributesDTO propInfAttr)
        {
            // When set, the custom action fully replaces the array comparison.
            if (CompareArrayAction != null)
            {
                CompareArrayAction(results, dtoExisting, dtoNew, objectStack, propInfAttr);
                return;
            }
            PropertyInfo propInfo = propInfAttr.PropInfo;
            // Both properties must be IList and their elements must implement IArrayElement.
            IList existingValue = (IList)propInfo.GetValue(dtoExisting, null);
            IList newValue = (IList)propInfo.GetValue(dtoNew, null);
            List<string> tempObjStack = new List<string>(objectStack);
            tempObjStack.Add(propInfo.Name);

            // When new is null but existing has elements, the whole array is either copied or
            // reported as missing. An existing array that is null or empty is not a difference.
            if (newValue == null && existingValue != null && existingValue.Count > 0)
            {
                if (MergeData)
                {
                    newValue = null;
                    {
                        // The copy is made by constructing the property's own type with the
                        // existing list as the single constructor argument. The property type
                        // needs such a constructor.
                        newValue = (IList)Activator.CreateInstance(propInfo.PropertyType, new IList[] { existingValue });
                        propInfo.SetValue(dtoNew, newValue, null);
                    }
                }
                else
                {
                    // CountMismatch is reported with the existing count against 0.
                    DifferenceFound(DTODifferenceType.CountMismatch, existingValue.Count, 0, propInfAttr, tempObjStack, results.Differences);
                }
            }
            else if (newValue != null && newValue.Count > 0 && existingValue == null)
            {
                // New elements with no existing array are reported as 0 against the new count.
                DifferenceFound(DTODifferenceType.CountMismatch, 0, newValue.Count, propInfAttr, tempObjStack, results.Differences);
            }
            else if (newValue != null && existingValue != null)
            {
                var index = 0;
                
                // Elements are matched by ArrayOffset, not by position. If several new elements
                // share an offset, the last one wins.
                foreach (IArrayElement childItem in existingValue)
                {
                    IArrayElement actualItem = null;
                   
                    foreach (IArrayElement arrElem in newValue.Cast<IArrayElement>().Where(arrElem1 => arrElem1.ArrayOffset == childItem.ArrayOffset))
                    {
                        actualItem = arrElem;
                    }

                    if (actualItem == null)
                    {
                        if (MergeData)
                        {
                            // The existing element object itself is appended to the new list. The
                            // second pass then finds it and does not report it as extra.
                            newValue.Add(childItem);
                        }
                        else
                        {
                            MissingElementFound(childItem.ArrayOffset, propInfAttr, tempObjStack, results.Differences);
                        }
                    }
                    else
                    {
                        // The "Line:n" label is the 1-based position in the existing list, not the
                        // ArrayOffset.
                        InternalCompareDTO(results, childItem, actualItem, CreateTempStack(tempObjStack, "Line:" + (index + 1).ToString()));
                    }
                    index++;
                }
                index = 0;

                // The second pass reports elements whose offset appears only in the new list.
                foreach (IArrayElement childItem in newValue)
                {
                    IArrayElement actualItem = null;

                    foreach (IArrayElement arrElem in existingValue.Cast<IArrayElement>().Where(arrElem1 => arrElem1.ArrayOffset == childItem.ArrayOffset))
                    {
                        actualItem = arrElem;
                    }

                    if (actualItem == null)
                    {
                        ExtraNewArrayElement(childItem, propInfAttr, tempObjStack, results.Differences);
                    }
                    index++;
                }
            }
        }

        //
        // Summary:
        //     Function happens when an Array element is missing from the new dto.
        //
        // Parameters:
        //   arrayOffset:
        //     The missing array offset.
        //
        //   propAttrInf:
        //     Property Attributes information.
        //
        //   tempObjStack:
        //     The current object path stack.
        //
        //   diffList:
        //     The current differences list.
        protected virtual void MissingElementFound(int arrayOffset, PropsAndAttributesDTO propAttrInf, List<string> tempObjStack, List<DTOCompareResultItem> diffList)
        {
            var objStack = CreateTempStack(tempObjStack, $"Missing element:{arrayOffset.ToString()}");
            {
                // The missing offset is reported as the existing value, with 0 as the new value.
                DifferenceFound(DTODifferenceType.ExtraNewArrayElement, arrayOffset, 0, propAttrInf, objStack, diffList);
            }
        }

        //
        // Summary:
        //     Function that happens when an array element is extra to the existing dto.
        //
        // Parameters:
        //   newValue:
        //     The extra newValue array element.
        //
        //   propAttrInf:
        //     Property Attributes information.
        //
        //   tempObjStack:
        //     The current object path stack.
        //
        //   diffList:
        //     The current differences list.
        protected virtual void ExtraNewArrayElement(IArrayElement newValue, PropsAndAttributesDTO propAttrInf, List<string> tempObjStack, List<DTOCompareResultItem> diffList)
        {
            // This mirrors MissingElementFound: 0 as the existing value and the extra element's
            // offset as the new value.
            DifferenceFound(DTODifferenceType.ExtraNewArrayElement, 0, newValue.ArrayOffset, propAttrInf, tempObjStack, diffList);
        }
        
        //
        // Summary:
        //     Creates a new temporary stack based on another stack.  Use for diverting the
        //     path/ stack without altering the existing stack.
        //
        // Parameters:
        //   baseStack:
        //     The base stack to use to create a temporary stack.
        //
        //   message1:
        //     Extra message to add to the temporary stack.
        //
        // Returns:
        //     List(Of String).
        private List<string> CreateTempStack(List<string> baseStack, string message1)
        {
            // The copy leaves baseStack unchanged, so sibling elements keep their own paths.
            return new List<string>(baseStack) { message1 };
        }

        //
        // Summary:
        //     Static function to create an object list of all the nodes that have differences
        //     from a given merge
        //
        // Parameters:
        //   sourceList:
        //     The DTO compare result items
        //
        // Returns:
        //     List(Of String).
        //
        // Remarks:
        //     Pretty good for logging purposes.
        public static List<string> CreateObjectList(List<DTOCompareResultItem> sourceList)
        {
            // This gives one dotted path per result item, in the same order as the items.
            return sourceList.Select(JoinedPropName).ToList();
        }

        /// <summary>
        /// Element 0 of the path is skipped and the rest are joined with dots. For example,
        /// ["Order","Lines","Line:2","Qty"] becomes "Lines.Line:2.Qty". A path with one element
        /// gives "".
        /// </summary>
        private static string JoinedPropName(DTOCompareResultItem item)
        {
            var joinedPropName = string.Empty;
            var index = 1;
            var lastIndex = item.ObjectStack.Count - 1;
            while (index <= lastIndex)
            {
                var segment = item.ObjectStack[index];
                joinedPropName = joinedPropName + ((index > 1) ? "." : "") + segment;
                index++;
            }
            return joinedPropName;
        }

        //
        // Summary:
        //     Delegates that can be fired when certain events in the comparison occur.
        public delegate void DifferentValueFoundDelegate(object existingValue, object newValue, PropsAndAttributesDTO propAttrInf, List<string> tempObjStack, List<DTOCompareResultItem> diffList);
        //
        // Summary:
        //     Delegates that can be fired when certain events in the comparison occur.
        public delegate void ComparisonDelegate(DTOCompareResults results, object dtoExisting, object dtoNew, List<string> objectStack, PropsAndAttributesDTO propInf);

        //
        // Summary:
        //     Constructo for the DTOComparer.
        //
        // Parameters:
        //   mergeData:
        //     Flag to merge data between the dto's when a missing value is encountered.
        public DTOComparer(bool mergeData)
        {
            // Only MergeData is set. IgnoreProperties stays null, so nothing is ignored.
            MergeData = mergeData;
        }

        //
        // Summary:
        //     Constructo for the DTOComparer.
        //
        // Parameters:
        //   ignoreProperties:
        //     List of property names to ignore during the comparison,
        public DTOComparer(List<string> ignoreProperties)
        {
            // A null list means no property is ignored.
            IgnoreProperties = (ignoreProperties);
        }

        //
        // Summary:
        //     Constructo for the DTOComparer.
        //
        // Parameters:
        //   mergeData:
        //     Flag to merge data between the dto's when a missing value is encountered.
        //
        //   ignoreProperties:
        //     List of property names to ignore during the comparison,
        public DTOComparer(bool mergeData, List<string> ignoreProperties)
        {
            MergeData = mergeData;
            IgnoreProperties = (ignoreProperties);
        }
        //
        // Summary:
        //     Constructor for the DTOComparer.
        public DTOComparer()
        {
        }
    }
}
