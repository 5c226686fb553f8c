/*
 * Turns Sage ObjectStore metadata objects into string dictionaries, browse results or column lists
 * by reading each requested field's value. Values come either from a field's PropertyDescriptor or
 * from a supplied per-field function, and enumeration values are shown as text when EnumHelper
 * gives any. FetchByFields adds a query column per field, runs Find, and converts each returned
 * view. A metadata helper adds a "UniqueReferenceNumber" field to the owner of a trading
 * allocation view collection.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;
using Prilelia.Sage200.Server.Types;
using Sage.Accounting.TradeLedger;
using Sage.Common.DataAccess;
using Sage.Common.Helper;
using Sage.ObjectStore;
using Sage.ObjectStore.Builder;
using Field = Sage.ObjectStore.Field;

namespace Prilelia.Sage200.Server.Utility

{
    public static class ExtensionMethods
    {
        #region Object Builders

        #region Dictionaries

        /// <summary>
        /// Null values become empty strings; a repeated field name makes Dictionary.Add throw
        /// ArgumentException.
        /// </summary>
        public static Dictionary<string, string> ConvertToDictionary(this MetaDataObject item,IEnumerable<Field> fields)
        {
            var dictionary = new Dictionary<string,string>();
            foreach (var field in fields)
            {
                if(field.PropertyDescriptor.GetValue(item) != null)
                {
                    dictionary.Add(field.Name, field.PropertyDescriptor.GetValue(item).ToString());
                }
                else
                {
                    dictionary.Add(field.Name, string.Empty);
                }
            }
            return dictionary;
        }

        /// <summary>
        /// The key is the field name and the value is the supplied function's result; ToDictionary
        /// also throws on duplicate field names.
        /// </summary>
        public static Dictionary<string, string> ConvertToDictionary<T>(this T item,IDictionary<Field,Func<Field,T,string>> fields)
            where T : MetaDataObject
        {
            return fields.ToDictionary(field => field.Key.Name, field => field.Value(field.Key,item));
        }
        public static BrowseResult ConvertToBrowseResult<T>(this T item,IDictionary<Field, Func<Field, T, string>> fields)
            where T : MetaDataObject
        {
            var browseResult = new BrowseResult();
            foreach (var field in fields)
            {
                browseResult.Add(new FieldValue(field.Key.Name, field.Value(field.Key, item)));
            }
            return browseResult;

        }

        #endregion

        #region Lists

        /// <summary>
        /// popupulateIn must already hold a list for each field name, since the indexer read throws
        /// KeyNotFoundException otherwise; each call appends one entry per field, so the lists stay
        /// aligned by row.
        /// </summary>
        public static void ConvertToList<T>(this T item,IDictionary<Field, Func<Field, T, string>> fields,IDictionary<string,List<string>> popupulateIn)
            where T : MetaDataObject
        {
            foreach (var field in fields)
            {
                popupulateIn[field.Key.Name].Add(field.Value(field.Key, item));
            }
        }
        /// <summary>
        /// As the overload above, but each value passes through mapFunc with the field name first
        /// and the raw string second.
        /// </summary>
        public static void ConvertToList<T>(this T item, IDictionary<Field, Func<Field, T, string>> fields, IDictionary<string, List<string>> popupulateIn, Func<string,string,string> mapFunc)
            where T : MetaDataObject
        {
            foreach (var field in fields)
            {
                var dto = field.Value(field.Key, item);
                popupulateIn[field.Key.Name].Add(mapFunc(field.Key.Name,dto));
            }
        }
        /// <summary>
        /// Null values still add an empty string, so each list grows by one per call and rows stay
        /// aligned across columns.
        /// </summary>
        public static void ConvertToList<T>(this T item,IEnumerable<Field> fields,IDictionary<string, List<string>> popupulateIn)
            where T : MetaDataObject
        {
            foreach (var field in fields)
            {
                
                if(field.PropertyDescriptor.GetValue(item) != null)
                { 
                    if(field.IsEnumeration)
                    {
                        // EnumHelper text is preferred; when it is blank, the raw value's ToString
                        // is used instead.
                        var enumValue = EnumHelper.EnumToText(field.PropertyDescriptor.GetValue(item)).ToString();
                        if(string.IsNullOrWhiteSpace(enumValue))
                            enumValue = field.PropertyDescriptor.GetValue(item).ToString();
                        popupulateIn[field.Name].Add(enumValue);
                    }
                    else
                        popupulateIn[field.Name].Add(field.PropertyDescriptor.GetValue(item).ToString());
                }
                else
                { 
                    popupulateIn[field.Name].Add(string.Empty);
                }
            }
        }

        /// <summary>
        /// Fields typed decimal, double, String or DateTime return the field's own typed getter
        /// without reading the item; other fields are read from the item through the
        /// PropertyDescriptor.
        /// </summary>
        public static object GetValueFromField(Field field, IMetaDataObject item)
        {
            var type = field.Type;
            if (type != null)
            {
                if (type == typeof(decimal))
                {
                    return field.GetDecimal();
                }
                if (type == typeof(double))
                {
                    return field.GetDouble();
                }
                if (type == typeof(String))
                {
                    return field.GetString();
                }
                if (type == typeof(DateTime))
                {
                    return field.GetDateTime();
                }
                
            }

            var value = field.PropertyDescriptor.GetValue(item);
            if (value != null)
            {
                if(field.IsEnumeration)
                {
                    var enumValue = EnumHelper.EnumToText(field.PropertyDescriptor.GetValue(item)).ToString();
                    if(string.IsNullOrWhiteSpace(enumValue))
                        return value.ToString();
                    return enumValue;
                }
                return value;
            }
            // A null value comes back as an empty string rather than null.
            return string.Empty;
        }

        #endregion

        #region ViewCollections

        /// <summary>
        /// Columns are appended to the existing query before Find, so the fields should not already
        /// be columns of this query.
        /// </summary>
        public static IEnumerable<IDictionary<string, string>> FetchByFields(this ViewCollection views,IEnumerable<Field> fields)
        {
            var list = new List<IDictionary<string, string>>();
            foreach (var field in fields)
            {
                views.Query.Columns.Add(new Column(field));
            }
            views.Find();
            foreach (MetaDataObject view in views)
            {
                list.Add(view.ConvertToDictionary(fields));
            }
            return list;
        }

        #endregion

        #endregion

        #region Metadata

        public static bool AddUniqueReferenceFilter(this TradingAllocationEntryViews tradingAllocationEntryViews)
        {
            // The collection's Owner is cast to MetaDataObject, so an owner of another type throws
            // InvalidCastException.
            var fields = (((MetaDataObject)((PersistentObjectCollection)tradingAllocationEntryViews).Owner).Fields);
            
            // The descriptor is added both to the owner's Fields and to its metadata
            // FieldDescriptors; returns true when added and false when the field already exists.
            if (!fields.ContainsKey("UniqueReferenceNumber"))
            {
                var descriptor = new FieldDescriptor();
                ((Sage.Common.Collections.NamedObject)descriptor).Name = "UniqueReferenceNumber";
                descriptor.DbType = System.Data.DbType.Int64;
                ((MetaDataObject) ((PersistentObjectCollection) tradingAllocationEntryViews).Owner).Fields.Add(descriptor);
                ((MetaDataObject) ((PersistentObjectCollection) tradingAllocationEntryViews).Owner).MetaData.FieldDescriptors.Add(descriptor);
                return true;
            }
            return false;
        }
        #endregion
        
        
        /// <summary>
        /// True for null, empty or whitespace-only strings.
        /// </summary>
        public static bool PrileliaEmpty(this string value)
        {
            return string.IsNullOrWhiteSpace(value);
        }
    }
}
