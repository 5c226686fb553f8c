/*
 * Builds the customer field metadata from the attributes on CustomerBaseDTO and caches it. If
 * custom-field support is set, it copies the attribute fields and transaction groups into a
 * combined definition, then appends each custom field as an editable field. Ten attachment
 * properties are then marked discontinued. The build runs only on the first call, so custom fields
 * added later are not picked up.
 */
using System.Collections.Generic;
using System.ComponentModel;
using Prilelia.API.Common.Licence;
using Prilelia.API.Common.MetaData;
using Prilelia.API.Types.Interfaces;
using Prilelia.API.Types.MetaData;
using Prilelia.Sage200.Finance.Server.Types.SalesLedger;
using Prilelia.Sage200.Server.Types;
using Prilelia.Sage200.Server.Types.Interfaces;
using Prilelia.Sage200.Types;
using Microsoft.VisualBasic.CompilerServices;

namespace Prilelia.Sage200.Customers.Server
{
    public class MetaDataSource : IMetaDataSource
    {
        /// <summary>
        /// Null until the first GetMetaData call; that call's definition is returned on every later
        /// call.
        /// </summary>
        private MetaDataDefinition _metaDataList;

		public ICustomFieldsSupport CustomFieldsSupport { get; set; }

		public MetaDataDefinition GetMetaData()
        {
            if (_metaDataList == null)
            {
                var metaData = new AttributeBasedMetadataBuilder().GetDTOInformation(typeof(CustomerBaseDTO));

                if (CustomFieldsSupport != null)
                {
                    var combined = new CombinedMetaDataDefinition();

                    foreach (var group in metaData.TransactionGroups)
                    {
                        combined.TransactionGroups.Add(group);
                    }

                    foreach (var field in metaData)
                    {
                        combined.Add(field);
                    }

                    var customFields = CustomFieldsSupport.GetCustomFields();

                    // A null custom field list is skipped, which leaves only the attribute-based
                    // fields.
                    if (customFields != null)
                    {
                        combined.CustomFields.AddRange(customFields);
                    }

                    // Each custom field becomes one metadata field. Its data type is converted to
                    // an integer PropertyType, and its description falls back to the name when
                    // blank.
                    foreach (var customField in combined.CustomFields)
                    {
                        combined.Add(new MetaDataField
                        {
                            BaseDTOType = customField.DTOType,
                            DataLength = customField.Length,
                            PropertyType = (PropertyType)Conversions.ToInteger(customField.DataType),
                            Description = string.IsNullOrWhiteSpace(customField.Description)
                                ? customField.Name
                                : customField.Description,
                            Name = customField.Name,
                            IsReadonly = false,
                            IsMandatory = customField.IsRequired
                        });
                    }

                    metaData = combined;
                }

                const string message = "Attachments cannot be supported in Excelerator";
                // Replaces any discontinued list the builder may have set.
                metaData.DiscontinuedProperties = new List<DiscontinuedProperty>();

                // Marks CustomerDTO.Attachment1 through CustomerDTO.Attachment10 as discontinued,
                // all with the same message.
                for (var index = 1; index <= 10; index++)
                {
                    metaData.DiscontinuedProperties.Add(new DiscontinuedProperty("CustomerDTO.Attachment" + index, "Discontinued", message));
                }

                _metaDataList = metaData;
            }
                

            return _metaDataList;
        }
    }
}
