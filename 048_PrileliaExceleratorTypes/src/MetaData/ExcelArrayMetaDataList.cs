/*
 * Holds the keyed collections used to declare Excel metadata from lambda expressions, where each
 * expression is turned into a full property name string by ExUtils.GetFullPropertyName.
 * ExcelArrayMetaDataList keys ExcelArrayMetaData items by Key. Its generic Add copies four default
 * flags from a parent ExcelBasicMetaData into the new item's ExcelBasicMetaDataList, so SetParent
 * must be called before that Add. The other three types store those names as a
 * property-to-property pairing, a per-DTO-type list of names, and a plain list of key ranges.
 */
using Prilelia.API.Types.MetaData;
using Prilelia.Excelerator.Types.MetaData;
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Xml.Serialization;


namespace Prilelia.Excelerator.Types.MetaData
{
    public class ExcelArrayMetaDataList : KeyedCollection<string, ExcelArrayMetaData>
    {
        protected override string GetKeyForItem(ExcelArrayMetaData item)
        {
            return item.Key;
        }

        /// <summary>
        /// Hides the base indexer with a read-only one whose only change is the error text for a
        /// missing key.
        /// </summary>
        [XmlIgnore]
        public new ExcelArrayMetaData this[string key]
        {
            get
            {
                // Checked first so a missing key throws a KeyNotFoundException that names the key.
                if (!Contains(key))
                    throw new KeyNotFoundException(
                        $"Arraypropertykey id {key} not found on list");
                return base[key];
            }
        }

        public ExcelArrayMetaData GetItem<TDTO>(System.Linq.Expressions.Expression<Func<TDTO, object>> expression)
        {
            string key = ExUtils.GetFullPropertyName(expression);
            if (!Contains(key))
                throw new KeyNotFoundException(
                    $"Arraypropertykey id {key} not found on list");
            return base[key];
        }

        public ExcelArrayMetaData Add<TDTO>(System.Linq.Expressions.Expression<Func<TDTO, object>> expression)
        {
            string key = ExUtils.GetFullPropertyName(expression);
            // KeyedCollection.Add throws ArgumentException when the key is already present, so
            // each property path can be added only once.
            Add(new ExcelArrayMetaData {Key = key});
            // Reads back the item just stored so the defaults below are written onto the instance
            // held by the collection.
            ExcelArrayMetaData result = base[key];

            // ParentMetaData comes from SetParent. If it was never set, this line throws after the
            // item has already been added to the list.
            result.ExcelBasicMetaDataList.DefaultBlankRangeExists = ParentMetaData.MetaDataFields.DefaultBlankRangeExists;
            result.ExcelBasicMetaDataList.DefaultAddDownloadOnly = ParentMetaData.MetaDataFields.DefaultAddDownloadOnly;
            result.ExcelBasicMetaDataList.DefaultCanBeHeader = ParentMetaData.MetaDataFields.DefaultCanBeHeader;
            result.ExcelBasicMetaDataList.DefaultSpecialProperties = ParentMetaData.MetaDataFields.DefaultSpecialProperties;
            return result;
        }


        protected ExcelBasicMetaData ParentMetaData { get; set; }

        public void SetParent(ExcelBasicMetaData parObject)
        {
            ParentMetaData = parObject;
        }
    }

    /// <summary>
    /// Each key is the full name from the first expression, and its value is the full name from the
    /// second. Dictionary.Add throws on a repeated first property, so a property can start only one
    /// pair.
    /// </summary>
    public class MutuallyExclusiveRangeList : Dictionary<string, string>
    {
        public void Add<TDTO>(System.Linq.Expressions.Expression<Func<TDTO, object>> expression1,
                              System.Linq.Expressions.Expression<Func<TDTO, object>> expression2)
        {
            string key = ExUtils.GetFullPropertyName(expression1);
            string valu = ExUtils.GetFullPropertyName(expression2);
            Add(key, valu);
        }

        /// <summary>
        /// Overload with two type parameters, so the two properties in a pair can belong to
        /// different DTO types.
        /// </summary>
        public void Add<TDTO1,TDTO2>(System.Linq.Expressions.Expression<Func<TDTO1, object>> expression1,
                            System.Linq.Expressions.Expression<Func<TDTO2, object>> expression2)
        {
            string key = ExUtils.GetFullPropertyName(expression1);
            string valu = ExUtils.GetFullPropertyName(expression2);
            Add(key, valu);
        }
    }

    /// <summary>
    /// Stores one list of mandatory property names per DTO type.
    /// </summary>
    public class MandatoryByTypeList : Dictionary<Type, List<string>>
    {
        public void Add<TDTO>(List<System.Linq.Expressions.Expression<Func<TDTO, object>>> expressions)
        {
            var newList = new List<string>();
            foreach (var expr in expressions)
            {
                newList.Add(ExUtils.GetFullPropertyName(expr));
            }
            // Keyed by typeof(TDTO), so a second Add for the same DTO type throws instead of
            // merging the lists.
            Add(typeof(TDTO), newList);
        }
    }

    /// <summary>
    /// Stores key range entries as full property name strings.
    /// </summary>
    public class KeyRangeList : List<String>
    {
        public void Add<TDTO>(System.Linq.Expressions.Expression<Func<TDTO, object>> expression)
        {
            Add(ExUtils.GetFullPropertyName(expression));
        }
    }
}
