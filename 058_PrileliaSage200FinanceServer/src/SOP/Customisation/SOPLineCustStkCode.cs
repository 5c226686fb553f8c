/*
 * Narrows the SOPOrderLine link of a customer stock code row to Sage's SOPOrderReturnLine type. It
 * reads and caches the line through the same backing fields as the base class, and its setter
 * hands off to the base so the foreign key is kept in step.
 */
using System;
using System.ComponentModel;
using Sage.Accounting.SOP;
using Sage.ObjectStore;

namespace Prilelia.Sage200.Finance.Server.SOP.Customisation
{
    public class SOPLineCustStkCode : PersistentSOPLineCustStkCode
    {
        public SOPLineCustStkCode()
        {
        }

        public SOPLineCustStkCode(ConnectionData connectionData, Type metaDataType)
            : base(connectionData, metaDataType)
        {
        }

        #region Properties

        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public new virtual SOPOrderReturnLine SOPOrderLine
        {
            get
            {
                // The line is loaded by the stored SOPOrderLineID key only while the cached object
                // is empty; the base key setter clears this cache whenever the key changes.
                if (_SOPOrderLineObject.IsNull)
                {
                    _SOPOrderLineObject.ValueRaw = base.GetForeignObject(new SOPOrderReturnLine(), _SOPOrderLine.GetDbKey());
                }
                return (SOPOrderReturnLine)_SOPOrderLineObject.Value;
            }
            // The base setter also writes the new line's primary key, or null, into the foreign
            // key field.
            set { base.SOPOrderLine = value; }
        }

        #endregion
    }
}
