/*
 * Builds the metadata definition for a DTO type T once and keeps it for later calls. The fields
 * come from DTOUtils.GetDTOInformation on T. When CustomFieldsSupport is set at that first call,
 * the fields are copied into a CombinedMetaDataDefinition together with the transaction groups,
 * the custom field list and one extra writable field per custom field. Because the result is
 * cached, setting CustomFieldsSupport after the first GetMetaData call changes nothing.
 */
using System.Collections.Generic;
using Prilelia.API.Types;
using Prilelia.API.Types.Interfaces;
using Prilelia.API.Types.MetaData;
using Prilelia.Sage200.Finance.Types;
using Prilelia.Sage200.Server.Types.Interfaces;
using Prilelia.Sage200.Server.Types;
using Prilelia.Sage200.Types;
using Prilelia.API.Common.MetaData;
using Prilelia.Sage200.Finance.Server.Types;

namespace Prilelia.Sage200.Finance.Server.Core
{
    using Microsoft.VisualBasic.CompilerServices;

    /// <summary>
    /// A base class for all meta data sources.
    /// </summary>
    /// <typeparam name="T">The DTO type derived from the <see cref="ExtendedMainBusinessDTO"/>.</typeparam>
    public abstract class MetaDataSourceBase<T> : IMetaDataSource
        where T : ExtendedMainBusinessDTO 
    {
        
        /// <summary>
        /// The meta data list.
        /// </summary>
        private MetaDataDefinition _metaDataList;

        /// <summary>
        /// Gets or sets the custom fields support.
        /// </summary>
        public ICustomFieldsSupport CustomFieldsSupport { get; set; }

        /// <summary>
        /// Gets the meta data.
        /// </summary>
        /// <returns>All the meta data available.</returns>
        public virtual MetaDataDefinition GetMetaData()
        {
            if (_metaDataList == null)
            {
                // First gather the DTO meta data
                MetaDataDefinition rawMetaDataList = DTOUtils.GetDTOInformation(typeof(T));

                // Without custom field support, the raw DTO definition is cached and returned
                // unchanged.
                if (CustomFieldsSupport != null)
                {
                    var combinedMetadata = new CombinedMetaDataDefinition();

                    // Transaction groups are copied first, then the DTO fields, so the custom
                    // fields added below come after all DTO fields.
                    foreach (var item in rawMetaDataList.TransactionGroups)
                    {
                        combinedMetadata.TransactionGroups.Add(item);
                    }

                    foreach (var item in rawMetaDataList)
                    {
                        combinedMetadata.Add(item);
                    }

                    // A null list from GetCustomFields is treated as no custom fields, and the
                    // combined definition then holds only the DTO fields.
                    List<CustomFieldDTO> customFields = CustomFieldsSupport.GetCustomFields();
                    if (customFields != null)
                    {
                        combinedMetadata.CustomFields.AddRange(customFields);
                    }

                    // Each custom field becomes a field keyed by its DTOType. A blank description
                    // falls back to the name: Name "Region" with Description "  " gives
                    // Description "Region". DataType goes through the Visual Basic ToInteger
                    // conversion and is then cast to PropertyType.
                    foreach (var customField in combinedMetadata.CustomFields)
                    {
                        combinedMetadata.Add(
                            new MetaDataField()
                                {
                                    KeyRoot = customField.DTOType,
                                    DataLength = customField.Length,
                                    PropertyType =
                                        (PropertyType)
                                        Conversions.ToInteger(customField.DataType),
                                    Description =
                                        (string.IsNullOrWhiteSpace(customField.Description)
                                             ? customField.Name
                                             : customField.Description),
                                    Name = customField.Name,
                                    IsReadonly = false,
                                    IsMandatory = customField.IsRequired
                                });
                    }

                    rawMetaDataList = combinedMetadata;
                }
                
                // Stored so that the reflection and the custom field call happen only on the first
                // request.
                _metaDataList = rawMetaDataList;
            }

            return _metaDataList;
        }
    }
}
