using System.ComponentModel;
using System.Runtime.Serialization;
using Sage.ObjectStore;

namespace Prilelia.Sage200.Finance.Server.SOP.Customisation
{
    /// <summary>
    /// This is the persistent object representing a collection of PersistentSOPLineCustStkCode
    /// </summary>
    [DataContract(IsReference = true, Namespace ="http://schemas.sage.com/sage200/2011/")]
    public class PersistentSOPLineCustStkCodes : PersistentObjectCollection
    {
        /// <summary>
        /// constructor
        /// </summary>
        public PersistentSOPLineCustStkCodes()
        {
        }

        #region Properties

        /// <summary>
        /// Strongly typed indexer for accessing "this" collection.
        /// </summary>
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public virtual new PersistentSOPLineCustStkCode this[int index]
        {
            get
            {
                // The cast assumes every element was loaded as a PersistentSOPLineCustStkCode.
                return (PersistentSOPLineCustStkCode)base[index];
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
                if (Query.Owner == null)
                {
                    // Created lazily so the query always has a typed prototype to build rows from.
                    Query.Owner = new PersistentSOPLineCustStkCode();
                }
                
                return Query.Owner;
            }
            set
            {
                // The owner fixes the element type, so it cannot be replaced.
                throw new System.ArgumentException("You are not allowed to change the Owner property of a collection");
            }
        }

        /// <summary>
        /// A strongly typed readonly property for accessing the first element in the collection
        /// </summary>
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public virtual PersistentSOPLineCustStkCode First
        {
            get
            {
                return (PersistentSOPLineCustStkCode)base.First;
            }
        }
        #endregion
    }
}
