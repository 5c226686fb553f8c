/*
 * Checks a business DTO against metadata field definitions, adding a message for each string that
 * is too long, each mandatory value that is missing and each read-only value that was supplied.
 * InternalValidate reads the metadata, picks the starting transaction level for the DTO's type and
 * walks the DTO and its runtime child lists level by level. CheckObject offers a separate walk
 * grouped by each field's KeyRoot. Messages are attached to the top-level DTO even when the value
 * came from a child. Property lists are cached by type name, in one cache for the life of the
 * instance and in another for one InternalValidate call.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;
using System.Reflection;
using Prilelia.API.Common;
using Prilelia.API.Common.Validation;
using Prilelia.API.Types;
using Prilelia.API.Types.MetaData;
using Prilelia.DTO.Base;
using Prilelia.DTO.Base.Attributes;
using Prilelia.DTO.Base.Core;
using Prilelia.DTO.Base.Enums;
using Prilelia.DTO.Base.Interfaces;
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;

namespace Prilelia.Sage200.Server.Validation
{
    public abstract class DTOPropertyValidatorBase<T> : Prilelia.API.Common.Validation.DTOValidatorBase<T> where T : BusinessDTO
    {
        protected PropsAndAttributesCache PropsAndAttributesCache = new PropsAndAttributesCache();
        private readonly Func<MetaDataDefinition> _metaDataFunc;
        /// <summary>
        /// Public properties by short type name, kept for the instance's lifetime, so each type is
        /// reflected once however many DTOs this validator checks.
        /// </summary>
        private readonly Dictionary<string, List<PropertyInfo>> _typePropertiesCache = new Dictionary<string, List<PropertyInfo>>();

        protected DTOPropertyValidatorBase(Func<MetaDataDefinition> metaDataFunc)
        {
            Ensure.IsNotNull(nameof(metaDataFunc), metaDataFunc);
            _metaDataFunc = metaDataFunc;
        }

        public DTOPropertyValidatorBase()
        {
        }

        public override string WhoAmI => Information.TypeName(this);

        /// <summary>
        /// The level comes from the TransactionGroups entry whose TypeName equals the runtime
        /// type's short name, or 0 when none matches; SingleOrDefault throws if two match.
        /// BeforeStartValidation runs after the metadata is read and before any field is checked.
        /// </summary>
        protected override bool InternalValidate(T busObj)
        {
            var baseType = busObj.GetType();
            var metaData = _metaDataFunc();
            // Shared by the whole recursive walk, so each child type's list property is looked up
            // once per call.
            var childObjectExistCollection = new Dictionary<string, PropertyInfo>();
            BeforeStartValidation(metaData);
            var transactionLevelValidate = metaData.TransactionGroups.SingleOrDefault(x => x.TypeName == baseType.Name)
                ?.Level ?? 0;
            return LengthValidationUsingTransactionLevel(metaData, transactionLevelValidate, busObj, childObjectExistCollection);
        }
        /// <summary>
        /// can be overridded by subclass if something needed to be done before start validation
        /// </summary>
        protected virtual void BeforeStartValidation(MetaDataDefinition metaDataDefinition) { }

        private string GetRootType(string dtoType)
        {
            return dtoType.Split('.')[0];
        }
        
        protected bool CheckObject(T busObj, IEnumerable<MetaDataField> metaDataList, string baseTypeName)
        {
            var processedType = string.Empty;
            var busObjType = busObj.GetType();
            var propsCache = PropsAndAttributesCache.GetCachedProperties(busObjType);

            foreach (var mdf in metaDataList)
            {
                // A field whose KeyRoot differs from the current base belongs to a nested object;
                // the whole group is handled on its first field, and the loop then moves on.
                if (mdf.KeyRoot != baseTypeName)
                {
                    // processedType holds only the most recent group, so later fields of the same
                    // group are skipped only while they are adjacent in the list.
                    if (mdf.KeyRoot == processedType)
                        continue;

                    processedType = mdf.KeyRoot;
                    var propMetaData = metaDataList.Where(x => x.KeyRoot == processedType);
                    // The property name is KeyRoot with the base prefix removed, e.g. base "Order"
                    // and KeyRoot "Order.Customer" give "Customer".
                    var propName = mdf.KeyRoot.Replace(string.Concat(baseTypeName, "."), "");
                    var propobj = busObj.GetType().GetProperty(propName)?.GetValue(busObj, null);
                    // A null nested object is not validated, so its mandatory fields raise no
                    // message.
                    if (propobj == null)
                        continue;
                    // A nested object of type T is checked recursively with its KeyRoot as the new
                    // base, while any other type is checked flat by CheckNestedObject; either one
                    // failing stops the whole check.
                    if (propobj is T typedObj
                        ? CheckObject(typedObj, propMetaData, mdf.KeyRoot)
                        : CheckNestedObject(busObj, propobj, propMetaData))
                        continue;
                    return false;
                }

                // Takes the first cached property with the field's name; a missing property yields
                // null, which only the mandatory check can reject.
                var objValue = propsCache.Where(pi => pi.PropInfo.Name == mdf.Name).ElementAtOrDefault(0)?.PropInfo
                    .GetValue(busObj, null);

                // Unlike the level walk, this returns at the first failing check, so a failing
                // call adds just one message.
                if (!ValidateLength(busObj, objValue, mdf, busObj.SourceId))
                    return false;

                if (!ValidateMandatory(busObj, objValue, mdf, busObj.SourceId))
                    return false;

                if (!ValidateReadOnly(busObj, objValue, mdf, busObj.SourceId))
                    return false;
            }

            return true;
        }

        /// <summary>
        /// Values are read from the nested object, but messages go to busObj under its SourceId.
        /// </summary>
        private bool CheckNestedObject(T busObj, object nestedObj, IEnumerable<MetaDataField> metaDataList)
        {
            var props = GetCachedProperties(nestedObj.GetType());
            foreach (var mdf in metaDataList)
            {
                var objValue = props.FirstOrDefault(pi => pi.Name == mdf.Name)?.GetValue(nestedObj, null);
                if (!ValidateLength(busObj, objValue, mdf, busObj.SourceId))
                    return false;
                if (!ValidateMandatory(busObj, objValue, mdf, busObj.SourceId))
                    return false;
                if (!ValidateReadOnly(busObj, objValue, mdf, busObj.SourceId))
                    return false;
            }
            return true;
        }

        protected bool LengthValidationUsingTransactionLevel(MetaDataDefinition def, int currentLevel, T busObj, IDictionary<string, PropertyInfo> childObjectExistCollection)
        {
            return LengthValidationUsingTransactionLevel(def, currentLevel, busObj, (IBusinessObjectWithSource)busObj, childObjectExistCollection);
        }

        /// <summary>
        /// busObj receives the messages and objectToValidate is where values are read: the same
        /// object at the top level, a child (of any DTO class) below it.
        /// </summary>
        private bool LengthValidationUsingTransactionLevel(MetaDataDefinition def, int currentLevel, T busObj, IBusinessObjectWithSource objectToValidate, IDictionary<string, PropertyInfo> childObjectExistCollection)
        {
            // Only fields at this level with a positive DataLength are checked, so the mandatory
            // and read-only checks here also apply only to those fields. Example: a header at
            // level 0 checks the level-0 fields, then each item in its runtime list is checked
            // against the level-1 fields.
            var isValid = ValidateObjectLength(busObj, def.Where(f => f.TransactionLevel == currentLevel && f.DataLength > 0).ToList(), objectToValidate);
            var childList = ContainChildList(objectToValidate, childObjectExistCollection);
            if (childList == null) return isValid;
            // The list is read from objectToValidate, and each item must implement
            // IBusinessObjectWithSource or the foreach cast throws.
            foreach (IBusinessObjectWithSource childObj in (IEnumerable)childList.GetValue(objectToValidate, null))
            {
                // The non-short-circuit & makes every child run even after a failure, so all
                // messages are collected.
                isValid = LengthValidationUsingTransactionLevel(def, currentLevel + 1, busObj, childObj, childObjectExistCollection) & isValid;
            }
            return isValid;
        }

        private PropertyInfo ContainChildList(IBusinessObjectWithSource objectToCheck, IDictionary<string, PropertyInfo> childObjectExistCollection)
        {
            // Cached by short type name; a null entry means the type was already found to have no
            // runtime list.
            if (childObjectExistCollection.Keys.Contains(objectToCheck.GetType().Name)) return childObjectExistCollection[objectToCheck.GetType().Name];

            // Only properties marked with DTOFieldAttribute whose SpecialProperties is RuntimeList
            // qualify; if several do, the first one returned by reflection is used.
            var listProp =
                objectToCheck.GetType().GetProperties().Where(
                    p =>
                    p.IsDefined(typeof (DTOFieldAttribute), false) &&
                    (((DTOFieldAttribute) (p.GetCustomAttributes(typeof (DTOFieldAttribute), false)[0])).
                     SpecialProperties == SpecialProperties.RuntimeList));
            if (listProp.Count() > 0)
            {
                childObjectExistCollection.Add(objectToCheck.GetType().Name, listProp.ElementAtOrDefault(0));
                return listProp.ElementAtOrDefault(0);
            }
            childObjectExistCollection.Add(objectToCheck.GetType().Name, null);
            return null;

        }


        private bool ValidateObjectLength(T busObj, IEnumerable<MetaDataField> mdfList, IBusinessObjectWithSource objectToValidate)
        {
            object objValue = objectToValidate;
            var sourceID = objectToValidate.SourceId;
            var isValid = true;
            foreach (var mdf in mdfList)
            {
                // The value holder is resolved from the field's KeyRoot; when it is null the value
                // is null, so the mandatory check fails and the length and read-only checks pass.
                objValue = ReflectionHelper.GetObjectFromNestedProperty(objectToValidate, mdf.KeyRoot);
                // Single throws if the resolved type has no property with the field's name.
                var value = objValue == null ? null : GetCachedProperties(objValue.GetType()).Where(pi => pi.Name == mdf.Name).Single().GetValue(objValue, null);
                // All three checks run for every field, collecting failures rather than stopping
                // early.
                if (!ValidateLength(busObj, value, mdf, sourceID)) isValid = false;
                if (!ValidateMandatory(busObj, value, mdf, sourceID)) isValid = false;
                if (!ValidateReadOnly(busObj, value, mdf, sourceID)) isValid = false;
            }
            return isValid;
        }

        protected bool ValidateLength(T busObj, object obj, MetaDataField mdf, object sourceID)
        {
            // Applies only to non-null string fields with a positive DataLength.
            if ((mdf.DataLength > 0) & (mdf.PropertyType == PropertyType.String) && (obj != null))
            {
                // Trailing spaces are not counted: with DataLength 5, "ABC  " trims to length 3
                // and passes, while "ABCDEF" fails and the message carries the field key and the
                // trimmed text.
                var dataToValidate = Conversions.ToString(obj).TrimEnd();
                if (dataToValidate.Length > mdf.DataLength)
                {
                    AddMessage(busObj, "InvalidLengthString", sourceID, mdf.Key(), dataToValidate);
                    return false;
                }
            }
            return true;
        }
        /// <summary>
        /// validate if Readonly property is populated
        /// </summary>
        protected virtual bool ValidateReadOnly(T busObj, object obj, MetaDataField mdf, object sourceID)
        {
            var result = false; 
            
            // Any non-null value fails, including an empty string.
            if ((mdf.IsReadonly) && (obj != null))
            {   
               result = true; 
            }

            if (result)
            {
                AddMessage(busObj, "ReadonlyPropertyProvided", sourceID, mdf.Key(), null);
                return false;
            }
            return true;
        }


        protected bool ValidateMandatory(T busObj, object obj, MetaDataField mdf, object sourceID)
        {
            var result = false; 
            
            // Only null fails; an empty string counts as provided.
            if ((mdf.IsMandatory) && (obj == null))
            {
                result = true; 
            }

            if (result)
            {
                AddMessage(busObj, "MandatoryDataMissing", sourceID, mdf.Key(), null);
                return false;
            }
            return true;
        }

        private List<PropertyInfo> GetCachedProperties(Type type)
        {
            // Filled on the first request for a type name and reused afterwards.
            if (!_typePropertiesCache.TryGetValue(type.Name, out var cache))
            {
                cache = type.GetProperties().ToList();
                _typePropertiesCache.Add(type.Name, cache);
            }
            return cache;
        }

        protected void AddMessage(T objectToValidate, string id, object sourceID, string propName, string propValue)
        {
            // The message arguments are the field key followed by the value, which is null for
            // mandatory and read-only messages.
            AddMessage(objectToValidate, id, new List<string> { propName, propValue });
        }
    }
}
