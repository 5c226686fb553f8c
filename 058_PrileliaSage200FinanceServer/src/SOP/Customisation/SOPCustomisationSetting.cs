/*
 * A thin subclass of PersistentSOPCustomisationSetting that only forwards its two constructors,
 * and that SOPCustomisationSettings uses as its element type.
 */
using System;
using Sage.ObjectStore;

namespace Prilelia.Sage200.Finance.Server.SOP.Customisation
{
    public class SOPCustomisationSetting : PersistentSOPCustomisationSetting
    {
        public SOPCustomisationSetting()
        {
        }

        public SOPCustomisationSetting(ConnectionData connectionData, Type metaDataType)
            : base(connectionData, metaDataType)
        {
        }
    }
}
