/*
 * Collects field metadata for DTO types into one MetaDataDefinition that GetMetaDataDefinition
 * hands back. Each property is named by a lambda such as c => c.Address.City, and the Add
 * overloads all forward to one Add that files the field into the complex, list or main collection
 * by its SpecialProperties flags. AddArray also records an ArrayMetaData entry. Every add looks up
 * T's transaction level through GetLevel, so AddGroups<T> must come first for a type or its adds
 * throw.
 */
namespace Prilelia.API.Common.MetaData
{
    using System;
    using System.Linq;
    using Prilelia.API.Types.MetaData;
    using System.Linq.Expressions;
    using Prilelia.DTO.Base.Attributes;
    using Prilelia.DTO.Base;

    using Prilelia.API.Types;

    public sealed class MetaDataBuilder
    {
        #region "Properties"
        public MetaDataDefinition GetMetaDataDefinition()
        {
            return _metaDataDefinition;
        }
        #endregion "Properties"

        #region "Fields"
        private readonly MetaDataDefinition _metaDataDefinition = new MetaDataDefinition();
        #endregion "Fields"

        #region "add methods"

        /// <summary>
        /// Each overload fills the arguments it lacks with an empty description, a length of 0 and
        /// SpecialProperties.None, then calls the four-argument Add.
        /// </summary>
        public MetaDataField Add<T>(Expression<Func<T, object>> expression)
        {
            return Add(expression, string.Empty, 0, SpecialProperties.None);
        }

        public MetaDataField Add<T>(Expression<Func<T, object>> expression, string description)
        {
            return Add(expression, description, 0, SpecialProperties.None);
        }

        public MetaDataField Add<T>(Expression<Func<T, object>> expression, short length)
        {
            return Add(expression, string.Empty, length, SpecialProperties.None);
        }

        public MetaDataField Add<T>(Expression<Func<T, object>> expression, SpecialProperties specialProperty)
        {
            return Add(expression, string.Empty, 0, specialProperty);
        }
        public MetaDataField Add<T>(Expression<Func<T, object>> expression, string description, SpecialProperties specialProperty)
        {
            return Add(expression, description, 0, specialProperty);
        }

        public MetaDataField Add<T>(Expression<Func<T, object>> expression, string description, short length)
        {
            return Add(expression, description, length, SpecialProperties.None);
        }

        /// <summary>
        /// The int length is cast to short; in the default unchecked context a value above 32767
        /// wraps, so 40000 becomes -25536.
        /// </summary>
        public MetaDataField Add<T>(Expression<Func<T, object>> expression, string description, int length)
        {
            return Add(expression, description, (short)length, SpecialProperties.None);
        }

        public MetaDataField Add<T>(Expression<Func<T, object>> expression, int length, SpecialProperties specialProperty)
        {
            return Add(expression, string.Empty, (short)length, specialProperty);
        }

        public MetaDataField Add<T>(Expression<Func<T, object>> expression, short length,SpecialProperties specialProperty)
        {
            return Add(expression, string.Empty, length, specialProperty);
        }

        public MetaDataField Add<T>(Expression<Func<T, object>> expression, string description, short length, SpecialProperties specialProperty)
        {
            MetaDataField item = null;

            // The flags are tested in a fixed order, so a value carrying both ComplexType and
            // ListProperty is filed only as a complex property.
            if (specialProperty.HasFlag(SpecialProperties.ComplexType))
            {
                // In these three branches the key comes from Utils.GetKey, and the description,
                // length and remaining flags passed in are not used.
                item = new MetaDataField(GetLevel<T>(), 0, "", false, false, typeof(T).Name, Utils.GetKey(expression.Body), PropertyType.Complex, false, false, 0);
                _metaDataDefinition.ComplexProperties.Add(item);
            }
            else if (specialProperty.HasFlag(SpecialProperties.ListProperty))
            {
                item = new MetaDataField(GetLevel<T>(), 0, "", false, false, typeof(T).Name, Utils.GetKey(expression.Body), PropertyType.ChildList, false, false, 0);
                _metaDataDefinition.ListProperties.Add(item);
            }
            else if (specialProperty.HasFlag(SpecialProperties.ArrayProperty))
            {
                item = new MetaDataField(GetLevel<T>(), 0, "", false, false, typeof(T).Name, Utils.GetKey(expression.Body), PropertyType.Array, false, false, 0);
                _metaDataDefinition.Add(item);
            }else if (!specialProperty.HasFlag(SpecialProperties.MultipleProperty))
            {
                item = CreateMetaDataField(expression, description, length, specialProperty, false);
                // GetLevel throws if no transaction group was registered for T, so in that case
                // the field never reaches the definition.
                item.TransactionLevel = GetLevel<T>();
                _metaDataDefinition.Add(item);
            }
            return item;
        }

        public MetaDataField Item<T>(Expression<Func<T, object>> expression)
        {
            // The lookup key is the type name plus the member path, so for c => c.Address.City on
            // a Customer it is Customer.Address.City.
            return _metaDataDefinition[Utils.GetMemberName(expression, null)];
        }

        internal static MetaDataField CreateMetaDataField<T>(Expression<Func<T, object>> expression, string description, short length, SpecialProperties specialProperty, bool isArray)
        {
            var body = expression.Body;
            MetaDataField metadataField = new MetaDataField();
            // GetMemberName fills Name and PropertyType from the last member of the path and sets
            // KeyRoot to the type name followed by the parent members, e.g. Customer.Address for c
            // => c.Address.City.
            Utils.GetMemberName(expression, metadataField);

            var rootKeyt = metadataField.KeyRoot;
            // Only the text before the first dot is kept, so KeyRoot Customer.Address gives
            // BaseDTOType Customer; a KeyRoot with no dot, as Customer for c => c.Id, is used
            // whole.
            var position = metadataField.KeyRoot.IndexOf(".");
            if (position>0)
            {
                rootKeyt = metadataField.KeyRoot.Substring(0,position);
            }

            metadataField.DataLength = length;

            if (string.IsNullOrWhiteSpace(description))
            {
                description = metadataField.Name; // set default description
            }
            metadataField.IsReadonly = specialProperty.HasFlag(SpecialProperties.ReadOnly);

            metadataField.IsMandatory = specialProperty.HasFlag(SpecialProperties.IsMandatory); 
            
            metadataField.Description = description;
            metadataField.BaseDTOType = rootKeyt;

            return metadataField;
        }

        public ArrayMetaData AddArray<T>(Expression<Func<T, object>> expression, int size)
        {
            // The size doubles as the data length, so AddArray(x => x.Codes, 5) records
            // ArrayLength 5 and DataLength 5.
            return AddArray(expression, size, size);
        }

        public ArrayMetaData AddArray<T>(Expression<Func<T, object>> expression, int size, int dataLength)
        {
            // The array list is created on first use, so a definition that never gets an array
            // needs none.
            if (_metaDataDefinition.ArrayMetaDataList == null)
            {
                _metaDataDefinition.ArrayMetaDataList = new ArrayMetaDataList();
            }

            var item = new MetaDataField(GetLevel<T>(), 0, "", false, false, typeof(T).Name, Utils.GetKey(expression.Body), PropertyType.Array, false, false, 0);
            item.TransactionLevel = GetLevel<T>();
            item.ArrayLength = size;
            item.DataLength = (short)dataLength;
            _metaDataDefinition.Add(item);


            // The entry carries the field's Key() and transaction level; the same instance is both
            // stored in ArrayMetaDataList and returned.
            var arrayProperty = new ArrayMetaData { Key = item.Key(), Level = item.TransactionLevel };
            _metaDataDefinition.ArrayMetaDataList.Add(arrayProperty);
            return arrayProperty;
        }

        /// <summary>
        /// Registers T under transactionLevel: a free level gets a new group, the same type at the
        /// same level is accepted again with no change, and a different type at a taken level
        /// throws.
        /// </summary>
        public GroupMetaData AddGroups<T>(int transactionLevel, string description)
        {
            if (!this._metaDataDefinition.TransactionGroups.Contains(transactionLevel))
            {
                this._metaDataDefinition.TransactionGroups.Add(new GroupMetaData(transactionLevel, typeof(T).Name, description, typeof(T)));
                int level = _metaDataDefinition.TransactionGroups.Where(g => g.TypeName == typeof(T).Name).FirstOrDefault().Level;
            }
            else if (this._metaDataDefinition.TransactionGroups[transactionLevel].TypeName != typeof(T).Name)
            { throw new Exception(string.Format("Transaction level {0} is mapped to {1}. Cannot mapped to {2}", transactionLevel, this._metaDataDefinition.TransactionGroups[transactionLevel].TypeName, typeof(T).Name)); }
            return this._metaDataDefinition.TransactionGroups[transactionLevel];
        }

        /// <summary>
        /// Gets the transaction level for a specified type.
        /// </summary>
        private int GetLevel<T>()
        {
            // Groups are matched on the simple type name, so two types with the same Name in
            // different namespaces share a level.
            var transactionGroup = _metaDataDefinition.TransactionGroups.Where(g => g.TypeName == typeof(T).Name);

            if (transactionGroup == null || transactionGroup.Count() == 0)
            {
                throw new Exception(string.Format("Enter transaction group for type '{0}' before add to metadata list.", typeof(T).Name));
            }

            // If T was registered at several levels, the first matching group in the collection
            // supplies the level.
            return transactionGroup.ElementAtOrDefault(0).Level;
        }


        /// <summary>
        /// Adds the specified expression.
        /// </summary>
        /// <typeparam name="T"></typeparam>
        /// <param name="expression">The expression.</param>
        /// <param name="description">The description.</param>
        /// <returns></returns>
        public MetaDataField AddToList<T>(Expression<Func<T, object>> expression, string description, SpecialProperties specialProperty)
        {
            
            // Unlike Add with ListProperty, this path builds the field through
            // CreateMetaDataField, so it carries Name, description, flags and BaseDTOType.
            var metaDataField = CreateMetaDataField(expression, description, 0, specialProperty, false);
            metaDataField.TransactionLevel = GetLevel<T>();
            _metaDataDefinition.ListProperties.Add(metaDataField);
            return metaDataField;
        }

        /// <summary>
        /// Adds the specified expression.
        /// </summary>
        /// <typeparam name="T"></typeparam>
        /// <param name="expression">The expression.</param>
        /// <param name="description">The description.</param>
        /// <returns></returns>
        public MetaDataField AddComplexTypeToList<T>(Expression<Func<T, object>> expression, string description, SpecialProperties specialProperty)
        {

            // The complex-property counterpart of AddToList: a fully built field goes into
            // ComplexProperties in place of the constructor-made one that Add uses.
            var metaDataField = CreateMetaDataField(expression, description, 0, specialProperty, false);
            metaDataField.TransactionLevel = GetLevel<T>();
            _metaDataDefinition.ComplexProperties.Add(metaDataField);
            return metaDataField;
        }
        #endregion "add methods"
    }
}
