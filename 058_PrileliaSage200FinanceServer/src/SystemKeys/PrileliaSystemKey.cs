namespace Prilelia.Sage200.Finance.Server.SystemKeys
{
    #region Using Directives
    using System;
    using System.ComponentModel;
    using System.Runtime.Serialization;
    using Sage.Common.Data;
    using Sage.ObjectStore;
    using Sage.ObjectStore.Builder;
    #endregion

    /// <summary>
    /// The PrileliaSystemKey class represents a database record - an instance of the PrileliaSystemKey class
    /// maps to a record in the PrileliaSystemKeys table. You add business logic to the
    /// PrileliaSystemKey class by adding code to the instance methods.
    /// Use the PrileliaSystemKeys class to retrieve collections of (zero or more) PrileliaSystemKey objects.
    /// </summary>
    public class PrileliaSystemKey : PersistentPrileliaSystemKey
    {
        /// <summary>
        /// Constructor
        /// </summary>
        public PrileliaSystemKey()
        {
        }

        /// <summary>
        /// Constructor for creating object with a specific connection data and metadata type.
        /// </summary>
        /// <param name="connectionData">Connection data for the object to be created with</param>
        /// <param name="metaDataType">The type of the meta-data</param>
        public PrileliaSystemKey(ConnectionData connectionData, Type metaDataType)
            : base(connectionData, metaDataType)
        {
        }
    }

    /// <summary>
    /// Represents an abstract base class for a collection of PrileliaSystemKeys. Use this collection class to 
    /// retrieve zero or more instances of the PrileliaSystemKey class by defining filter(s) and then calling the Find or FindFirst instance methods inherited from the 
    /// PersistentObjectCollection base class. You add business logic to the PrileliaSystemKeys collection class by adding code to the 
    /// instance methods. To add business logic to the individual PrileliaSystemKey objects in the collection, you add code to the PrileliaSystemKey class.
    /// </summary>
    [DataContract(IsReference = true, Namespace = "http://schemas.sage.com/sage200/2011/")]
    public class PrileliaSystemKeys : PersistentPrileliaSystemKeys
    {
        /// <summary>
        /// Constructor
        /// </summary>
        public PrileliaSystemKeys()
        {
        }

        /// <summary>
        /// Gets an item at a specific index.
        /// </summary>
        /// <param name="index">Zero based index of the item to be retrieved.</param>
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public virtual new PrileliaSystemKey this[int index]
        {
            // This narrows the base indexer to PrileliaSystemKey; the cast throws if the slot
            // holds another PersistentObject type.
            get { return (PrileliaSystemKey)base[index]; }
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
                    // The owner is created on first read so the query always has a typed
                    // PrileliaSystemKey to work from.
                    this.Query.Owner = new PrileliaSystemKey();
                }
                return this.Query.Owner;
            }
            set
            {
                // The owner is fixed by the collection type, so any attempt to set it throws.
                throw new ArgumentException("You are not allowed to change the Owner property of a collection");
            }
        }

        /// <summary>
        /// Returns the first PrileliaSystemKey in the collection. If the collection is empty, null is returned.
        /// </summary>
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public virtual new PrileliaSystemKey First
        {
            // This is null when the collection is empty, so callers must check for null before
            // reading KeyName or KeyValue.
            get { return (PrileliaSystemKey)base.First; }
        }
    }
}
