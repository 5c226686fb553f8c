using System;
using System.Collections;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Linq;
using System.Reflection;
using Prilelia.DTO.Base.Attributes;
using Prilelia.DTO.Base.Core;
using Prilelia.API.Types.MetaData;
using Prilelia.API.Types;

#pragma warning disable 1591
namespace Prilelia.API.Common.MetaData
{
    public static class DTOUtils
    {
        /// <summary>
        /// Statistics used to identify when the meta data structures are created
        /// in the system. 
        /// </summary>
        public static int MetaDataExtractedCount;

        /// <summary>
        /// Cache of metadata definitions, keyed by full DTO type name.
        /// </summary>
        private static Dictionary<string, MetaDataDefinition> _attrCache = new Dictionary<string, MetaDataDefinition>();

        /// <summary>
        /// Extracts the relevant information in the DTOType attribute attached to the type received
        /// </summary>
        /// <param name="type">Type with the DTOType attribute</param>
        /// <param name="addAdditionalFields">Method to add additional fields not defined at attribute level</param>
        /// <returns>A complete metadata definition from the Type parameter received</returns>
        public static MetaDataDefinition GetDTOInformation(Type type, Action<MetaDataDefinition> addAdditionalFields = null)
        {
            // get the values from cache
            if (_attrCache.ContainsKey(type.FullName))
            {
                // A cached definition is returned as it is, so addAdditionalFields runs only on
                // the call that builds the entry and is ignored on every later hit for the same
                // type name.
                return _attrCache[type.FullName];
            }

            MetaDataDefinition mdObjectResult = new MetaDataDefinition();
            // Counts cache misses only, meaning the number of times a definition is actually
            // built.
            MetaDataExtractedCount++;
            ExtractDTOInformation(mdObjectResult, type, 0);
            // The entry is cached before addAdditionalFields runs. The callback changes that same
            // instance, so the extra fields also end up in the cached definition.
            _attrCache.Add(type.FullName, mdObjectResult);

            // add additional custom fields if needed
            if (addAdditionalFields != null)
            {
                addAdditionalFields(mdObjectResult);
            }

            return mdObjectResult;
        }

        /// <summary>
        /// Extracts the relevant information in the DTOType attribute attached to the type received
        /// </summary>
        /// <param name="type">Type with the DTOType attribute</param>
        /// <param name="modifyArraySizes">Collection of Name,Size pairs to override the 
        /// size defined in the DTO objects.</param>
        /// <returns>A complete metadata definition from the Type parameter received</returns>
        public static MetaDataDefinition GetDTOInformation(Type type, Dictionary<string, int> modifyArraySizes)
        {
            // get the values from cache
            if (_attrCache.ContainsKey(type.FullName))
            {
                // This overload shares its cache with the other one. When an entry already exists
                // for the type name, modifyArraySizes has no effect.
                return _attrCache[type.FullName];
            }

            MetaDataDefinition mdObjectResult = new MetaDataDefinition();
            MetaDataExtractedCount++;
            ExtractDTOInformation(mdObjectResult, type, 0, "", modifyArraySizes);
            _attrCache.Add(type.FullName, mdObjectResult);

            return mdObjectResult;
        }

        /// <summary>
        /// Gets the information for a single DTO Field
        /// </summary>
        /// <param name="dtoType">DTO Type name</param>
        /// <param name="propertyName">Property name</param>
        /// <returns></returns>
        private static MetaDataField GetSingleDTOInformation(Type dtoType, string propertyName)
        {
            // GetProperties returns public properties only, and the first one whose name matches
            // is used.
            foreach (var singlePropInfo in dtoType.GetProperties())
            {
                if (singlePropInfo.Name == propertyName)
                {
                    object[] attTypeCollection = singlePropInfo.GetCustomAttributes(typeof (DTOFieldAttribute), false);

                    // be sure we got at least one
                    if (attTypeCollection.Length > 0)
                    {
                        DTOFieldAttribute dtoAttr = (DTOFieldAttribute) attTypeCollection[0];

                        return CreateMDF(singlePropInfo, dtoAttr);
                    }
                    else
                    {
                        // The property exists but has no DTOField attribute. A name that matches
                        // no property falls through to the exception below instead.
                        throw new Exception("DataMember(), DTOField attributes not found on ComplexType default property:"+propertyName);
                    }   
                }
            }

            throw new Exception("Complex type default property not found:" + propertyName);
        }

        private static void ExtractPropertiesInformation(MetaDataDefinition metaDataList,
            Type dtoType,
            int transactionLevel,
            string baseType,
            int arrayLength,
            Dictionary<string, int> modifyArraySizes)
        {
            // loop through the properties of this type
            PropertyInfo[] piArray = dtoType.GetProperties();
            // An empty baseType marks a top-level call. Complex-type recursion passes a dotted
            // path such as "Order.Address" instead.
            var baseTypeKey = string.IsNullOrWhiteSpace(baseType) ? dtoType.Name : baseType;
            var arrayLoopLength = 1;

            // determine the root type to use further down
            string keyRoot = baseTypeKey;

            // keyRoot is the part before the first period, so "Order.Address" gives "Order". A
            // leading period (index 0) leaves the whole key unchanged.
            var indexOfPeriod = baseTypeKey.IndexOf(".");
            if (indexOfPeriod > 0)
            {
                // use the root type for keying purposes
                keyRoot = baseTypeKey.Substring(0, indexOfPeriod);
            }

            // An arrayLength of -1 means the type is not an array element and its fields keep the
            // plain key. Any other value suffixes the key with a 1-based index, as in "Order_1".
            for (int loop = 0, limit = (arrayLoopLength - 1); loop <= limit; loop++)
            {
                // handle the current base type depending on whether its an array or not
                string currentBaseType = arrayLength == -1 ? baseTypeKey : string.Format("{0}_{1}", baseTypeKey, loop + 1);

                // iterate through this type properties
                foreach (PropertyInfo propInf in piArray)
                {
                    object[] attArray = propInf.GetCustomAttributes(typeof(DTOFieldAttribute), false);

                    // be sure we got at least one
                    if (attArray.Length > 0)
                    {
                        DTOFieldAttribute dtoAttr = (DTOFieldAttribute)attArray[0];

                        // The order of these checks matters. IsList wins over an array attribute,
                        // which wins over ComplexType, and NotPersisted is looked at only when
                        // none of these applies.
                        if (dtoAttr.SpecialProperties.HasFlag(SpecialProperties.IsList))
                        {
                            Type childType;

                            if (propInf.PropertyType.IsGenericType)
                            {
                                childType = propInf.PropertyType.GetGenericArguments()[0];
                                // The element type is extracted one transaction level deeper, into
                                // the same definition, so its fields sit alongside the parent's
                                // fields.
                                ExtractDTOInformation(metaDataList, childType, transactionLevel + 1);
                            }
                            else if (propInf.PropertyType.BaseType.Name == typeof(BusinessListBase<>).Name)
                            {
                                childType = propInf.PropertyType.BaseType.GetGenericArguments()[0];
                                ExtractDTOInformation(metaDataList, childType, transactionLevel + 1, "", modifyArraySizes);
                            }
                            else if (propInf.PropertyType.BaseType.Name == typeof(KeyedCollection<,>).Name)
                            {
                                childType = propInf.PropertyType.BaseType.GetGenericArguments()[1];
                                ExtractDTOInformation(metaDataList, childType, transactionLevel + 1);
                            }

                            // The list property itself is recorded with PropertyType.ChildList, and its
                            // element fields were added by the recursion above.
                            var lp = new MetaDataField(transactionLevel,
                                0, "",
                                false, false,
                                currentBaseType,
                                propInf.Name,
                                PropertyType.ChildList,
                                false, false, 0);

                            metaDataList.ListProperties.Add(lp);
                        }
                        else if (dtoAttr is DTOFieldArrayAttribute)
                        {
                            // get its array length
                            var aL = ((DTOFieldArrayAttribute)dtoAttr).ArrayLength;

                            // Override keys take the form "TypeKey.Property", for example
                            // "Order.Lines".
                            if (null != modifyArraySizes && modifyArraySizes.ContainsKey(baseTypeKey + "." + propInf.Name))
                                aL = modifyArraySizes[baseTypeKey + "." + propInf.Name];

                            // create a metadatafield for this property and add it
                            var arrayMdf = new MetaDataField(transactionLevel,
                                0, "",
                                false, false,
                                currentBaseType,
                                propInf.Name,
                                PropertyType.Array,
                                false, false, 0);
                            arrayMdf.ArrayLength = aL;
                            // The array field goes into the main definition. Its element layout is
                            // stored separately, in an ArrayMetaData linked by this field's Key().
                            metaDataList.Add(arrayMdf);

                            // recursively go through the array fields

                            var arrayMdd = new ArrayMetaData()
                            {
                                Key = arrayMdf.Key()
                            };

                            if (propInf.PropertyType.IsGenericType)
                            {
                                ExtractPropertiesInformation(arrayMdd.MetaDataDefinition,
                                    propInf.PropertyType.GetGenericArguments()[0],
                                    transactionLevel,
                                    "", -1, modifyArraySizes);
                            }
                            else if (propInf.PropertyType.BaseType.Name == typeof(BusinessListBase<>).Name)
                            {
                                var childType = propInf.PropertyType.BaseType.GetGenericArguments()[0];
                                ExtractPropertiesInformation(arrayMdd.MetaDataDefinition, childType, transactionLevel + 1,
                                    "", aL, modifyArraySizes);
                            }
                            else
                            {
                                // Only generic types and types derived from BusinessListBase are
                                // accepted as array containers. Anything else stops extraction
                                // with an exception.
                                throw new SystemException("Invalid type used for array:" + propInf.Name);
                            }
                            // add this array to the current structure
                            if (null == metaDataList.ArrayMetaDataList)
                            {
                                metaDataList.ArrayMetaDataList = new ArrayMetaDataList();
                            }
                            metaDataList.ArrayMetaDataList.Add(arrayMdd);

                        }
                        else if (dtoAttr.SpecialProperties.HasFlag(SpecialProperties.ComplexType))
                        {
                            // create a MetadataField for this type
                            var ct = new MetaDataField(transactionLevel,
                                0, "",
                                false, false,
                                currentBaseType,
                                propInf.Name,
                                PropertyType.Complex,
                                false, false, 0);
                            // The complex property is recorded, and its own fields are then
                            // flattened into the same definition under the prefix
                            // "Parent.Property".
                            metaDataList.ComplexProperties.Add(ct);

                            // now get its properties
                            ExtractPropertiesInformation(metaDataList, propInf.PropertyType,
                                transactionLevel, currentBaseType + "." + propInf.Name, -1, modifyArraySizes);

                        }
                        else if (!dtoAttr.SpecialProperties.HasFlag(SpecialProperties.NotPersisted))
                        {
                            // NotPersisted fields never reach this branch, so they are not added
                            // to the definition at all.
                            var isReadOnly = dtoAttr.SpecialProperties.HasFlag(SpecialProperties.IsReadOnly);
                            // keyRoot is passed on as the BaseDTOType, so nested complex fields
                            // still name the top-level type.
                            var mdf = CreateMDF(propInf, dtoAttr, currentBaseType, transactionLevel, isReadOnly, keyRoot);
                            metaDataList.Add(mdf);
                        }
                    }
                }
            }
        }

        private static void ExtractDTOInformation(MetaDataDefinition metaDataList, Type dtoType, int transactionLevel)
        {
            ExtractDTOInformation(metaDataList, dtoType, transactionLevel, "", null);
        }

        private static void ExtractDTOInformation(MetaDataDefinition metaDataList, Type dtoType, int transactionLevel, string baseType)
        {
            ExtractDTOInformation(metaDataList, dtoType, transactionLevel, baseType, null);
        }

        private static void ExtractDTOInformation(MetaDataDefinition metaDataList, Type dtoType, int transactionLevel, string baseType, Dictionary<string, int> modifyArraySizes)
        {
            // Properties are extracted first, so transaction groups for deeper list levels are
            // added before this type's own group.
            ExtractPropertiesInformation(metaDataList, dtoType, transactionLevel, baseType, -1, modifyArraySizes);

            string dtoTypeDescription = string.Empty;
            object[] atts = dtoType.GetCustomAttributes(typeof(DTOTypeAttribute), false);

            // be sure we got at least one
            if (atts.Length > 0)
            {
                // get the first one
                DTOTypeAttribute dtoType2 = (DTOTypeAttribute)atts[0];
                dtoTypeDescription = dtoType2.Description;
            }

            // add a transaction group for this information
            if (!metaDataList.TransactionGroups.Contains(transactionLevel))
            {
                // Only one group is kept per transaction level, and the first type to reach a
                // level claims it.
                metaDataList.TransactionGroups.Add(new GroupMetaData(
                    transactionLevel,
                    dtoType.Name,
                    dtoTypeDescription,
                    dtoType));
            }
        }

        /// <summary>
        /// Creates a MetaDataField instance based on the information received from the PropertyInfo object and
        /// the DTOField attribute.
        /// </summary>
        /// <param name="propInf">PropertyInfo received from the DTO Object</param>
        /// <param name="dtoAttr">The DTOAttribute found on the DTO object.</param>
        /// <returns>MetaDataField result.</returns>
        private static MetaDataField CreateMDF(PropertyInfo propInf, DTOFieldAttribute dtoAttr)
        {
            // determine the data type, get its name to work with it
            var valueType = propInf.PropertyType;
            // For a generic type such as Nullable<Int32>, the first type argument's name ("Int32")
            // is used.
            string valueType2;

            // determine if the element is an array.
            if (valueType.IsGenericType)
            {
                // use its type name
                valueType2 = valueType.GetGenericArguments()[0].Name;

            }
            else
            {
                // Enum.Parse below throws an ArgumentException when this type name is not a
                // PropertyType member.
                valueType2 = valueType.Name;
            }

            var mdf = new MetaDataField
            {
                DataLength = dtoAttr.Length,
                Description = dtoAttr.Description,
                IsMandatory = dtoAttr.SpecialProperties.HasFlag(SpecialProperties.Mandatory),
                IsReadonly = false,
                Name = propInf.Name,
                PropertyType = (PropertyType)Enum.Parse(typeof(PropertyType), valueType2),
                IsCompanyProperty = dtoAttr.IsCompanyProperty
            };

            return mdf;
        }

        /// <summary>
        /// Creates a MetaDataField instance based on the information received from the PropertyInfo object and
        /// the DTOField attribute.
        /// </summary>
        /// <param name="propInf">PropertyInfo received from the DTO Object</param>
        /// <param name="dtoAttr">The DTOAttribute found on the DTO object.</param>
        /// <param name="parentTypeName">Parent type name</param>
        /// <param name="transactionLevel">Transaction level</param>
        /// <returns>MetaDataField result.</returns>
        private static MetaDataField CreateMDF(PropertyInfo propInf, DTOFieldAttribute dtoAttr, string parentTypeName, int transactionLevel)
        {
            return CreateMDF(propInf, dtoAttr, parentTypeName, transactionLevel, false);
        }

        /// <summary>
        /// Creates a MetaDataField instance based on the information received from the PropertyInfo object and
        /// the DTOField attribute.
        /// </summary>
        /// <param name="propInf">PropertyInfo received from the DTO Object</param>
        /// <param name="dtoAttr">The DTOAttribute found on the DTO object.</param>
        /// <param name="parentTypeName">Parent type name</param>
        /// <param name="transactionLevel">Transaction level</param>
        /// <param name="isReadOnly">Indicates whether this object and its children properties and children object are readonly.</param>
        /// <returns>MetaDataField result.</returns>
        private static MetaDataField CreateMDF(PropertyInfo propInf, DTOFieldAttribute dtoAttr, string parentTypeName, int transactionLevel, bool isReadOnly)
        {
            var rvMDF = CreateMDF(propInf, dtoAttr);
            rvMDF.KeyRoot = parentTypeName;
            rvMDF.TransactionLevel = transactionLevel;
            rvMDF.IsReadonly = isReadOnly;

            return rvMDF;
        }

        /// <summary>
        /// Creates a MetaDataField instance based on the information received from the PropertyInfo object and
        /// the DTOField attribute.
        /// </summary>
        /// <param name="propInf">PropertyInfo received from the DTO Object</param>
        /// <param name="dtoAttr">The DTOAttribute found on the DTO object.</param>
        /// <param name="parentTypeName">Parent type name</param>
        /// <param name="transactionLevel">Transaction level</param>
        /// <param name="isReadOnly">Indicates whether this object and its children properties and children object are readonly.</param>
        /// <param name="baseDTOType">Base DTO type where the property is declared.</param>
        /// <returns>MetaDataField result.</returns>
        private static MetaDataField CreateMDF(PropertyInfo propInf, DTOFieldAttribute dtoAttr, string parentTypeName, int transactionLevel, bool isReadOnly, string baseDTOType)
        {

            // Unlike the two-argument overload, this one maps the type through
            // Utils.PropertyToDataType instead of parsing the type name.
            var rvPropType = Prilelia.API.Types.Utils.PropertyToDataType(propInf.PropertyType);

            // create the MetaData field for this element and add it to the definition collection
            var mdf = new MetaDataField()
            {
                PropertyType = rvPropType,
                DataLength = dtoAttr.Length,
                Description = dtoAttr.Description,
                IsMandatory = dtoAttr.SpecialProperties.HasFlag(SpecialProperties.Mandatory),
                Name = propInf.Name,
                IsCompanyProperty = dtoAttr.IsCompanyProperty,
                KeyRoot = parentTypeName,
                TransactionLevel = transactionLevel,
                IsReadonly = isReadOnly,
                BaseDTOType = baseDTOType
            };

            return mdf;
        }

        /// <summary>
        /// Clears the cache of MetaData definitions, removing 
        /// the definitions from memory.
        /// </summary>
        public static void ClearCache()
        {
            // After clearing, the next GetDTOInformation call for each type rebuilds its
            // definition and increments MetaDataExtractedCount again.
            _attrCache.Clear();
        }

        /// <summary>
        /// CompareMergeDTO allows to determine which properties are currently null at a destination DTO and replaces
        /// such properties with the ones in this instance.
        /// </summary>
        /// <param name="dtoExisting">DTO object that contains the current up to date information for this DTO.</param>
        /// <param name="dtoNew">DTO object received with modifications that should replace any empty properties at
        /// the current DTO instance, being this the destination or target DTO object.</param>
        /// <returns>Returns a list of fields that changed, only when the new DTO has valid, not empty values.</returns>
        public static List<DTOCompareResultItem> CompareMergeDTO(object dtoExisting, object dtoNew)
        {
            // The path starts with the new object's type name, and each nested result adds its own
            // segments after it.
            return CompareMergeDTO(dtoExisting, dtoNew, new[] { dtoNew.GetType().Name }.ToList(), null);
        }

        /// <summary>
        /// Compares two dto structures.
        /// </summary>
        /// <param name="dtoExisting">DTO object that contains the current up to date information for this DTO.</param>
        /// <param name="dtoNew">DTO object received with modifications that should replace any empty properties at
        /// the current DTO instance, being this the destination or target DTO object.</param>
        /// <param name="ignoreProperties">Property list to ignore. Optional.</param>
        /// <returns>Returns a list of fields that changed, only when the new DTO has valid, not empty values.</returns>
        public static List<DTOCompareResultItem> CompareMergeDTO(object dtoExisting,
             object dtoNew, List<string> ignoreProperties)
        {
            return CompareMergeDTO(dtoExisting, dtoNew, new[] { dtoNew.GetType().Name }.ToList(), ignoreProperties);
        }

        /// <summary>
        /// CompareMergeDTO allows to determine which properties are currently null at a destination DTO and replaces
        /// such properties with the ones in this instance.
        /// </summary>
        /// <param name="dtoExisting">DTO object that contains the current up to date information for this DTO.</param>
        /// <param name="dtoNew">DTO object received with modifications that should replace any empty properties at
        /// the current DTO instance, being this the destination or target DTO object.</param>
        /// <param name="objectStack">A list of string that represent the path traveled so far. The lits is consumed as the method recurses.</param>
        /// <param name="ignoreProperties">Property list to ignore. Optional.</param>
        /// <returns>Returns a list of fields that changed, only when the new DTO has valid, not empty values.</returns>
        public static List<DTOCompareResultItem> CompareMergeDTO(object dtoExisting, object dtoNew,
            List<string> objectStack, List<string> ignoreProperties)
        {
            // assumes that dtoExisting object is of the same type as this instance
            Type oType = dtoExisting.GetType();
            // dtoExisting must not be null. Its type's properties are read from dtoNew as well, so
            // both objects need the same properties.
            PropertyInfo[] properties = oType.GetProperties();
            var results = new List<DTOCompareResultItem>();

            // iterate through the properties of the Metadata to add them to the MetaDataDefinition object
            foreach (PropertyInfo propInf in properties)
            {
                object[] attArray = propInf.GetCustomAttributes(typeof(DTOFieldAttribute), false);

                // Names are matched against every level of the recursion, because the same ignore
                // list is passed down.
                if (!(ignoreProperties != null && ignoreProperties.Contains(propInf.Name)))
                {
                    // be sure we got at least one
                    if (attArray.Length > 0)
                    {
                        var dtoAttr = (DTOFieldAttribute)attArray[0];

                        // clone the current stack
                        var newObjectStack = new List<string>(objectStack);

                        var isArray = dtoAttr is DTOFieldArrayAttribute;

                        // Only plain fields are compared and merged here. Read-only and
                        // not-persisted fields are skipped entirely.
                        if (!dtoAttr.SpecialProperties.HasFlag(SpecialProperties.NotPersisted)
                            && !dtoAttr.SpecialProperties.HasFlag(SpecialProperties.IsList)
                            && !dtoAttr.SpecialProperties.HasFlag(SpecialProperties.ComplexType)
                            && !dtoAttr.SpecialProperties.HasFlag(SpecialProperties.IsReadOnly)
                            && !isArray)
                        {   // standard property    
                            var existingValue = propInf.GetValue(dtoExisting, null);
                            var newValue = propInf.GetValue(dtoNew, null);
                            // Values are compared by their ToString text, so two values count as
                            // equal when their text is equal.
                            var existingPropVal = existingValue?.ToString();
                            var newPropVal = newValue?.ToString();

                            newObjectStack.Add(propInf.Name);

                            Type valueType = propInf.PropertyType;

                            // determine if the element is an array.
                            if (propInf.PropertyType.IsGenericType)
                            {
                                valueType = propInf.PropertyType.GetGenericArguments()[0];
                            }

                            // if the value it's a string, determine if it needs to be copied, when the new value 
                            // is EMPTY UNSPECIFIED, otherwise don't copy into the new object.
                            if (valueType.Equals(typeof(string)))
                            {
                                // when this happen, simply copy the value
                                if (newPropVal == null)
                                {
                                    // A null new value is treated as unspecified. The existing
                                    // value is copied into dtoNew and no change is reported.
                                    propInf.SetValue(dtoNew, existingValue, null);
                                }
                                else if (!string.IsNullOrWhiteSpace(existingPropVal) | !string.IsNullOrWhiteSpace(newPropVal))
                                {
                                    // This is reached only when at least one side is non-blank.
                                    // Two blank values such as "" and " " are never reported.
                                    if (existingPropVal != newPropVal)
                                    {
                                        results.Add(new DTOCompareResultItem(existingPropVal, newPropVal, newObjectStack));
                                    }
                                }
                            }
                            else  // if not a string, always copy the value
                            {
                                // when this happen, simply copy the value
                                if (newPropVal == null)
                                {
                                    // For non-string values the same rule applies: null means
                                    // unspecified, so the existing value is copied over.
                                    propInf.SetValue(dtoNew, existingValue, null);
                                }
                                else
                                {
                                    if (existingPropVal != newPropVal)
                                    {
                                        results.Add(new DTOCompareResultItem(existingPropVal, newPropVal, newObjectStack));
                                    }
                                }
                            }
                        }
                        else if (isArray)
                        {
                            results.AddRange(CompareArray(dtoExisting, dtoNew, objectStack, ignoreProperties, propInf));
                        }
                        else if (dtoAttr.SpecialProperties.HasFlag(SpecialProperties.ComplexType))
                        {
                            // The recursive call reads the existing object's type, so the existing
                            // complex value must be non-null.
                            var existingArray = propInf.GetValue(dtoExisting, null);
                            var newArray = propInf.GetValue(dtoNew, null);

                            // The "Complex type:" prefix marks this path segment as a nested
                            // object in the reported path.
                            newObjectStack.Add("Complex type:" + propInf.Name);

                            // iterate through the properties
                            results.AddRange(CompareMergeDTO(existingArray, newArray, newObjectStack, ignoreProperties));
                        }
                        else if (dtoAttr.SpecialProperties.HasFlag(SpecialProperties.IsList))
                        {
                            var existingArray = (ICollection)propInf.GetValue(dtoExisting, null);
                            var newArray = (ICollection)propInf.GetValue(dtoNew, null);

                            // Both collections must be non-null here, because Count is read
                            // without a null check.
                            if (existingArray.Count != newArray.Count)
                            {
                                newObjectStack.Add(propInf.Name);
                                newObjectStack.Add("Count");
                                results.Add(new DTOCompareResultItem(existingArray.Count, newArray.Count, newObjectStack));
                            }

                            // iterate through both lists and compare
                            var loopExisting = 0;

                            newObjectStack.Add(propInf.Name);
                            newObjectStack.Add("Line:" + (loopExisting + 1));

                            // Only the positions that both lists hold are compared; a shorter
                            // new list is recorded by the count above.
                            foreach (var existingDto in existingArray.Cast<object>().Take(newArray.Count))
                            {
                                // call recursively
                                results.AddRange(CompareMergeDTO(existingDto, newArray.OfType<object>().ElementAtOrDefault(loopExisting), newObjectStack, ignoreProperties));
                                loopExisting++;
                            }
                        }
                    }
                }
            }

            return results;
        }

        private static List<DTOCompareResultItem> CompareArray(object dtoExisting, object dtoNew, List<string> objectStack, List<string> ignoreProperties, PropertyInfo propInf)
        {
            // iterate through each array element
            var existingArrayCollection = (ICollection)propInf.GetValue(dtoExisting, null);
            var newArrayCollection = (ICollection)propInf.GetValue(dtoNew, null);

            var results = new List<DTOCompareResultItem>();
            // The stack is copied so that segments added here do not change the caller's list.
            var finalStack = new List<string>(objectStack);
            finalStack.Add("Array type:" + propInf.Name);

            // A missing collection on either side, with items on the other, is reported as a count
            // change with 0 on the missing side.
            if (newArrayCollection == null && existingArrayCollection != null && existingArrayCollection.Count > 0)
            {
                finalStack.Add(propInf.Name);
                finalStack.Add("Count");
                results.Add(new DTOCompareResultItem(existingArrayCollection.Count, 0, finalStack));
            }
            else if ((newArrayCollection != null && newArrayCollection.Count > 0 && existingArrayCollection == null))
            {
                finalStack.Add(propInf.Name);
                finalStack.Add("Count");
                results.Add(new DTOCompareResultItem(0, newArrayCollection.Count, finalStack));
            }
            else if ((newArrayCollection != null && existingArrayCollection != null && newArrayCollection.Count != existingArrayCollection.Count))
            {
                finalStack.Add(propInf.Name);
                finalStack.Add("Count");
                results.Add(new DTOCompareResultItem(existingArrayCollection.Count, newArrayCollection.Count, finalStack));
            }
            else if ((newArrayCollection != null && existingArrayCollection != null))
            {
                var newItems = newArrayCollection.Cast<object>().ToList();
                var itemIndex = 0;
                foreach (var existingItem in existingArrayCollection)
                {
                    results.AddRange(CompareMergeDTO(existingItem, newItems[itemIndex++], finalStack, ignoreProperties));
                }
            }


            return results;
        }
    }
}
