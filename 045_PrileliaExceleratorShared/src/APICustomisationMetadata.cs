/*
 * Gives derived customisation classes a helper that builds a CustomMetaDataField for a custom
 * property on DTO type T. Both the base DTO type and the key root are set to T's simple type name.
 */
using System;
using Prilelia.API.Types.MetaData;

namespace Prilelia.Excelerator.Shared
{
    /// <summary>
    /// Base for all customisaton metadata
    /// </summary>
    public abstract class APICustomisationMetadata
    {

        protected APICustomisationMetadata()
        {

        }

        protected virtual MetaDataField CreateCustomMetaData<T>(string name, string description, PropertyType dataType = PropertyType.String, int dataLength = -1)
        {

            var m = (new CustomMetaDataField
            {
                BaseDTOType = typeof(T).Name,
                KeyRoot = typeof(T).Name,
                DataLength = 50,
                Description = description,
                Name = name,
            });
            // DataLength starts at 50 from the initialiser, and the default of -1 keeps it. Any
            // value of 0 or more replaces it after a cast to short, so a dataLength of 200 gives a
            // length of 200.
            if (dataLength > -1)
            {
                m.DataLength = (short)dataLength;
            }
            m.PropertyType = dataType;

            return m;
        }

    }

}
