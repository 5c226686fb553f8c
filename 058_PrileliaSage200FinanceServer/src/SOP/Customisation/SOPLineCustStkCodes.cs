/*
 * Presents the customer stock code collection with SOPLineCustStkCode as its element type. The
 * indexer and First cast what the base collection returns, and Owner puts a SOPLineCustStkCode on
 * the query as the collection's prototype, which those casts rely on.
 */
using System.ComponentModel;
using System.Runtime.Serialization;
using Sage.ObjectStore;

namespace Prilelia.Sage200.Finance.Server.SOP.Customisation
{
    [DataContract(IsReference = true, Namespace ="http://schemas.sage.com/sage200/2011/")]
    public class SOPLineCustStkCodes : PersistentSOPLineCustStkCodes
    {
        public SOPLineCustStkCodes()
        {
        }

        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public new virtual SOPLineCustStkCode this[int index]
        {
            get
            {
                // Throws InvalidCastException if the element at this index is not a
                // SOPLineCustStkCode.
                return (SOPLineCustStkCode) base[index];
            }
            set
            {
                base[index] = value;
            }
        }

        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public override PersistentObject Owner
        {
            get
            {
                if (Query.Owner == null)
                {
                    // The prototype is created lazily on the first read and kept on the query, so
                    // later reads share the same instance.
                    Query.Owner = new SOPLineCustStkCode();
                }
                
                return Query.Owner;
            }
            set
            {
                // Any assignment throws, so the prototype is fixed by the getter.
                throw new System.ArgumentException("You are not allowed to change the Owner property of a collection");
            }
        }

        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public new virtual SOPLineCustStkCode First
        {
            get
            {
                // A null from base.First passes through the cast unchanged.
                return (SOPLineCustStkCode)base.First;
            }
        }
    }
}
