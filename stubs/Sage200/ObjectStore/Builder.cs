// Stand-in for the Sage 200 SDK (not the real SDK): Sage.ObjectStore.Builder - the attributes that
// describe a persistent object's table, key and columns, read by the stand-in's object store.
using System;
using System.Data;

namespace Sage.ObjectStore.Builder
{
    public enum AllowOverwriteType { True = 0, False = 1, Never = 2, Client = 3, Equals = 4 }
    public enum InsertOperation { Always = 0, Never = 1, CreateChildren = 2 }
    public enum DeleteOperation { Always = 0, Never = 1, DeleteChildren = 2 }

    /// <summary>Names the table a persistent object is kept in.</summary>
    [AttributeUsage(AttributeTargets.Class, Inherited = true)]
    public partial class PersistentObjectAttribute : Attribute
    {
        public PersistentObjectAttribute() { }
        public PersistentObjectAttribute(string name) { Name = name; }
        public string Name { get; set; }
        public string TableName { get; set; }
    }

    /// <summary>Describes one column of a persistent object.</summary>
    [AttributeUsage(AttributeTargets.Property)]
    public partial class MetaDataFieldAttribute : Attribute
    {
        public string ColumnName { get; set; }
        public DbType DbType { get; set; }
        public bool IsPrimaryKey { get; set; }
        public bool IsTransient { get; set; }
        public bool IsNullable { get; set; }
        public bool IsReadOnly { get; set; }
        public bool IsUnique { get; set; }
        public bool IsIndexed { get; set; }
        public string FieldPropertyName { get; set; }
        public string LinkedFieldName { get; set; }
        public AllowOverwriteType AllowOverwrite { get; set; }
        public object DefaultValue { get; set; }
        public string FormatMask { get; set; }
        public int Precision { get; set; }
        public int Scale { get; set; }
        public int FormatScale { get; set; }
        public string Description { get; set; }
    }

    [AttributeUsage(AttributeTargets.Class, AllowMultiple = true, Inherited = true)]
    public partial class ParentRelationshipAttribute : Attribute
    {
        public string ParentObject { get; set; }
        public string ParentTable { get; set; }
        public string ChildTable { get; set; }
        public string ParentKey { get; set; }
        public string ChildKey { get; set; }
        public InsertOperation InsertOperation { get; set; }
        public DeleteOperation DeleteOperation { get; set; }
    }

    [AttributeUsage(AttributeTargets.Class, AllowMultiple = true, Inherited = true)]
    public partial class ChildRelationshipAttribute : Attribute
    {
        public string ChildObject { get; set; }
        public string ChildTable { get; set; }
        public string ParentKey { get; set; }
        public string ChildKey { get; set; }
        public InsertOperation InsertOperation { get; set; }
        public DeleteOperation DeleteOperation { get; set; }
    }
}
