/*
 * Presents the SOP customisation settings collection with SOPCustomisationSetting as its element
 * type. The indexer and First cast what the base collection returns, and Owner puts a
 * SOPCustomisationSetting on the query as the collection's prototype, which those casts rely on.
 */
using System.ComponentModel;
using System.Runtime.Serialization;
using Sage.ObjectStore;

namespace Prilelia.Sage200.Finance.Server.SOP.Customisation
{
    [DataContract(IsReference = true, Namespace ="http://schemas.sage.com/sage200/2011/")]
    public class SOPCustomisationSettings : PersistentSOPCustomisationSettings
    {
        public SOPCustomisationSettings()
        {
        }

        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public new virtual SOPCustomisationSetting this[int index]
        {
            get
            {
                // Throws InvalidCastException if the element at this index is not a
                // SOPCustomisationSetting.
                return (SOPCustomisationSetting) base[index];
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
                    // The prototype is created lazily on the first read and stored on the query,
                    // so later reads return the same instance.
                    Query.Owner = new SOPCustomisationSetting();
                }
                
                return Query.Owner;
            }
            set
            {
                // Any assignment throws, so the prototype can only come from the getter.
                throw new System.ArgumentException("You are not allowed to change the Owner property of a collection");
            }
        }

        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public new virtual SOPCustomisationSetting First
        {
            get
            {
                // If base.First returns null, the cast passes the null through unchanged.
                return (SOPCustomisationSetting)base.First;
            }
        }
    }
}
