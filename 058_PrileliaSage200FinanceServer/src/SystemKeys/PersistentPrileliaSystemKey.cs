namespace Prilelia.Sage200.Finance.Server.SystemKeys
{
    #region Using Directives
    using System;
    using System.ComponentModel;
    using System.Data;
    using System.Runtime.Serialization;
    using Sage.Common.Data;
    using Sage.ObjectStore;
    using Sage.ObjectStore.Builder;
    #endregion

    /// <summary>
    /// The PersistentPrileliaSystemKey class represents a database record - an instance of the PersistentPrileliaSystemKey class
    /// maps to a record in the PrileliaSystemKeys table. Extend this class when adding business logic to the 
    /// PrileliaSystemKey class by adding code to the PrileliaSystemKey class.
    /// Use the PersistentPrileliaSystemKeys class to retrieve collections of (zero or more) PersistentPrileliaSystemKey objects.
    /// </summary>
    [PersistentObject(TableName="PrileliaSystemKey", Name="PrileliaSystemKey")]
    [DataContract(IsReference=true, Namespace="http://schemas.sage.com/sage200/2011/" )]
    public class PersistentPrileliaSystemKey : PersistentObject
    {
        #region Constants

        /// <summary>
        /// Defines the constant for the ID field in the schema 
        /// </summary>
        public const string FIELD_ID = "ID";

        /// <summary>
        /// The field instance for the ID field
        /// </summary>
        protected Field _ID;

        /// <summary>
        /// Defines the constant for the KeyName field in the schema 
        /// </summary>
        public const string FIELD_KEYNAME = "KeyName";

        /// <summary>
        /// The field instance for the KeyName field
        /// </summary>
        protected Field _KeyName;

        /// <summary>
        /// Defines the constant for the KeyValue field in the schema 
        /// </summary>
        public const string FIELD_KEYVALUE = "KeyValue";

        /// <summary>
        /// The field instance for the KeyValue field
        /// </summary>
        protected Field _KeyValue;

        /// <summary>
        /// Defines the constant for the Description field in the schema 
        /// </summary>
        public const string FIELD_DESCRIPTION = "Description";

        /// <summary>
        /// The field instance for the Description field
        /// </summary>
        protected Field _Description;

        #endregion

        /// <summary>
        /// Constructor
        /// </summary>
        public PersistentPrileliaSystemKey() : base()
        {
        }

        /// <summary>
        /// Constructor for creating object with a specific connection data and metadata type.
        /// </summary>
        /// <param name="connectionData">Connection data for the object to be created with</param>
        /// <param name="metaDataType">The type of the meta-data</param>
        public PersistentPrileliaSystemKey(ConnectionData connectionData, Type metaDataType) 
                        : base(connectionData, metaDataType) 
        {
        }

        //////////////////////////
        // PERSISTENT PROPERTIES
        /// <summary>
        /// Gets the ID field for this instance.
        /// </summary>
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        [MetaDataField(IsReadOnly=true, AllowOverwrite=AllowOverwriteType.True, IsPrimaryKey=true, IsIndexed=true, IsUnique=true, DbType=DbType.Int64, Precision=19, FormatMask="99999999999")]
		public virtual DbKey ID
        {
            // ID is the read-only 64-bit primary key; only the store assigns it and no setter is
            // offered.
            get { return this._ID.GetDbKey();}
        }

        /// <summary>
        /// Gets or sets the KeyName field for this instance.
        /// </summary>
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        [MetaDataField(IsIndexed=true, IsUnique=true, DbType=DbType.String)]
		public virtual string KeyName
        {
            // KeyName is indexed and unique, so saving a second record with an existing name
            // violates the constraint.
            get{ return this._KeyName.GetString();}
            set{ this._KeyName.Value = value; }
        }

        /// <summary>
        /// Gets or sets the KeyValue field for this instance.
        /// </summary>
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        [MetaDataField(IsNullable=true, DbType=DbType.String, Precision=100)]
		public virtual string KeyValue
        {
            // KeyValue is nullable and limited to 100 characters; longer values do not fit the
            // column.
            get{ return this._KeyValue.GetString();}
            set{ this._KeyValue.Value = value; }
        }

        /// <summary>
        /// Gets or sets the Description field for this instance.
        /// </summary>
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        [MetaDataField(IsNullable=true, DbType=DbType.String, Precision=200)]
		public virtual string Description
        {
            // Description is nullable and limited to 200 characters.
            get{ return this._Description.GetString();}
            set{ this._Description.Value = value; }
        }
        //END PERSISTENT PROPERTIES	
    }

    /// <summary>
    /// Represents an abstract base class for a collection of PrileliaSystemKeys. Use this collection class to 
    /// retrieve zero or more instances of the PrileliaSystemKey class by defining filter(s) and then calling the Find or FindFirst instance methods inherited from the 
    /// PersistentObjectCollection base class. Extend this class when adding code to the PrileliaSystemKeys collection class. 
    /// To add business logic to the individual PrileliaSystemKey objects in the collection, you add code to the PrileliaSystemKey class.
    /// </summary>
    [DataContract(IsReference = true, Namespace = "http://schemas.sage.com/sage200/2011/")]
    public class PersistentPrileliaSystemKeys : PersistentObjectCollection
    {
        /// <summary>
        /// Constructor
        /// </summary>
        public PersistentPrileliaSystemKeys() : base()
        {
        }

        /// <summary>
        /// Gets an item at a specific index.
        /// </summary>
        /// <param name="index">Zero based index of the item to be retrieved.</param>
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public virtual new PersistentPrileliaSystemKey this[int index]
        {
            // The cast throws if an element is not a PersistentPrileliaSystemKey.
            get { return (PersistentPrileliaSystemKey)base[index]; }
            set { base[index] = value; }
        }
        /// <summary>
        /// Gets or sets the owning object that may be optionally passed in when creating a new Query object using the Query.New() methods.
        /// </summary>
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public override PersistentObject Owner
        { 
            get
            {
                if (this.Query.Owner == null)
                {
                    // A default instance becomes the query owner on first read; the setter below
                    // forbids replacing it.
                    this.Query.Owner = new PersistentPrileliaSystemKey();
                }
                return this.Query.Owner;
            }
            set
            {
                throw new ArgumentException("You are not allowed to change the Owner property of a collection");
            }
        }

        /// <summary>
        /// Returns the first PersistentPrileliaSystemKey in the collection. If the collection is empty, null is returned.
        /// </summary>
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public virtual new PersistentPrileliaSystemKey First
        {
            // This returns null when the collection is empty.
            get { return (PersistentPrileliaSystemKey)base.First; }
        }
    }
}
