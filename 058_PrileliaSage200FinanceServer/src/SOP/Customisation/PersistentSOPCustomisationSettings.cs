using System.ComponentModel;
using System.Runtime.Serialization;
using Sage.ObjectStore;

namespace Prilelia.Sage200.Finance.Server.SOP.Customisation
{
    /// <summary>
    /// This is the persistent object representing a collection of PersistentSOPCustomisationSetting
    /// </summary>
    [DataContract(IsReference = true, Namespace ="http://schemas.sage.com/sage200/2011/")]
    public class PersistentSOPCustomisationSettings : PersistentObjectCollection
    {
        /// <summary>
        /// constructor
        /// </summary>
        public PersistentSOPCustomisationSettings()
        {
        }

        #region Properties

        /// <summary>
        /// Strongly typed indexer for accessing "this" collection.
        /// </summary>
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public virtual new PersistentSOPCustomisationSetting this[int index]
        {
            get
            {
                // The cast assumes every element was loaded as a
                // PersistentSOPCustomisationSetting; any other element type throws
                // InvalidCastException here.
                return (PersistentSOPCustomisationSetting)base[index];
            }
            set
            {
                base[index] = value;
            }
        }

        /// <summary>
        /// This readonly property returns the 'virtual prototype' of the collection.
        /// </summary>
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public override PersistentObject Owner
        {
            get
            {
                // The prototype is created lazily on first access, so a query run before Owner is
                // read still gets a typed owner here.
                if (Query.Owner == null)
                {
                    Query.Owner = new PersistentSOPCustomisationSetting();
                }
                
                return Query.Owner;
            }
            set
            {
                // The owner decides which type the query materialises, so replacing it is refused
                // outright.
                throw new System.ArgumentException("You are not allowed to change the Owner property of a collection");
            }
        }

        /// <summary>
        /// A strongly typed readonly property for accessing the first element in the collection
        /// </summary>
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public virtual PersistentSOPCustomisationSetting First
        {
            get
            {
                // Returns the first row of the query result, cast to the setting type.
                return (PersistentSOPCustomisationSetting)base.First;
            }
        }
        #endregion
    }
}
