/*
 * Turns the add-in fields declared in a Sage object's metadata into CustomFieldDTO lists, and
 * caches the built list by object type name for the life of the provider. Every public entry point
 * goes through GetCustomFields(object, string). That method returns an empty list for anything
 * that is not an IMetaDataObject and otherwise calls InternalGetCustomFields. The list for a type
 * name is built and stored only the first time that name is seen. Every call, first or later,
 * returns copies stamped with the caller's parent type, not the cached list itself.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Prilelia.Sage200.Server.Types;
using Prilelia.Sage200.Types;
using Sage.ObjectStore;

namespace Prilelia.Sage200.Server.Core
{
    public class CustomFieldsProvider : ICustomFieldsProvider
    {
        /// <summary>
        /// Keyed by the unqualified runtime type name, so types that share a short name in
        /// different namespaces share one entry.
        /// </summary>
        private readonly Dictionary<string, CustomFields> _customFieldList = new Dictionary<string, CustomFields>();

        public CustomFields GetCustomFields(object sageObject, string parentType)
        {
            // A null argument also fails the pattern test, so it yields an empty list rather than
            // an exception.
            if (!(sageObject is IMetaDataObject metaDataObject))
                return new CustomFields();

            return InternalGetCustomFields(metaDataObject, parentType);
        }

        public CustomFields GetCustomFieldsInSageType(object sageObject)
        {
            return GetCustomFields(sageObject, string.Empty);
        }

        CustomFields ICustomFieldsProvider.GetCustomFields(object sageObject)
        {
            return GetCustomFieldsInSageType(sageObject);
        }

        /// <summary>
        /// Results are concatenated in input order, and an empty input list gives an empty result.
        /// </summary>
        public CustomFields GetCustomFields(List<object> sageObjects, string parentType)
        {
            var customFields = new CustomFields();
            foreach (var field in sageObjects)
            {
                customFields.AddRange(GetCustomFields(field, parentType));
            }

            return customFields;
        }

        private CustomFields InternalGetCustomFields(IMetaDataObject metaDataObject, string parentType)
        {
            CustomFields customFields = new CustomFields();

            string sageType = metaDataObject.GetType().Name;
            if (_customFieldList.ContainsKey(sageType))
                return CopyCustomFiledList(parentType, sageType);

            // Only add-in fields with a blank AddInRelationField are kept. A non-nullable field
            // becomes required, and Precision is cast to short to give Length.
            customFields.AddRange(metaDataObject.Fields
                .Where(f => f.IsAddInField && string.IsNullOrWhiteSpace(((Field)f).AddInRelationField)).Select(f =>
                   new CustomFieldDTO
                   {
                       DTOType = parentType,
                       DataType = GetPropertyType(((Field)f).DbType),
                       Description = ((Field)f).Description,
                       IsRequired = !((Field)f).IsNullable,
                       Length = (short)((Field)f).Precision,
                       Name = ((Field)f).Name,
                       Value = ((Field)f).DefaultValue,
                       PartOf = PartOf.Both
                   }));
            
            _customFieldList.Add(sageType, customFields);
            // Even on the first build the caller gets new DTOs in a new list, so adding, removing
            // or reassigning entries in the returned list never changes the cache.
            return CopyCustomFiledList(parentType, sageType);
        }

        private CustomFields CopyCustomFiledList(string parentType, string sageType)
        {
            var customFields = new CustomFields();
            foreach (var customField in _customFieldList[sageType])
            {
                var copyField = new CustomFieldDTO();
                copyField.Copy(customField);
                copyField.DTOType = parentType;

                customFields.Add(copyField);
            }

            return customFields;
        }

        /// <summary>
        /// Maps a database type to the .NET type name stored as DataType. All integer widths
        /// collapse to "Int32", so an Int64 field reports "Int32", and any unlisted type, such as
        /// Guid or Binary, falls through to "String".
        /// </summary>
        private string GetPropertyType(System.Data.DbType item)
        {
            switch (item)
            {
                case System.Data.DbType.Boolean:
                    return typeof(bool).Name;
                case System.Data.DbType.Date:
                case System.Data.DbType.DateTime:
                case System.Data.DbType.DateTime2:
                case System.Data.DbType.DateTimeOffset:
                    return typeof(DateTime).Name;
                case System.Data.DbType.Decimal:
                    return typeof(decimal).Name;
                case System.Data.DbType.Int16:
                case System.Data.DbType.Int32:
                case System.Data.DbType.Int64:
                    return typeof(int).Name;
                default:
                    return typeof(string).Name;
            }
        }
    }
}
