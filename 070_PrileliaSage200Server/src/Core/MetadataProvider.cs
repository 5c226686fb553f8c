/*
 * Builds the column list for a browse from a Sage metadata object's fields. All three public
 * GetMetadata overloads forward to the virtual GetMetadataList and pass null for whichever factory
 * dictionaries they lack. A field is produced by a caller-supplied factory keyed by its name when
 * one exists. Otherwise it is described directly, but only if it is a browsable, non-expression,
 * non-key field backed by a real column. Factories for names absent from the metadata are appended
 * at the end.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Prilelia.DTO.Base.MetaData;
using Prilelia.Sage200.Types;
using Sage.ObjectStore;

namespace Prilelia.Sage200.Server.Core
{
    public class MetadataProvider : IBrowseMetadataGenerator
    {
        public IEnumerable<BrowseMetadata> GetMetadata(object metadata, IEnumerable<string> mandatoryFields,
            bool allowFilterOnMandatory = true)
        {
            return GetMetadataList(metadata, mandatoryFields, allowFilterOnMandatory, null, null);
        }

        public IEnumerable<BrowseMetadata> GetMetadata(object metadata, IEnumerable<string> mandatoryFields,
            bool allowFilterOnMandatory, IDictionary<string, Func<object, BrowseMetadata>> additionalFields)
        {
            return GetMetadataList(metadata, mandatoryFields, allowFilterOnMandatory, additionalFields, null);
        }

        public IEnumerable<BrowseMetadata> GetMetadata(object metadata, IEnumerable<string> mandatoryFields,
            bool allowFilterOnMandatory,
            IDictionary<string, Func<object, BrowseMetadata>> additionalFieldsInMetadata,
            IDictionary<string, Func<object, BrowseMetadata>> additionalFieldsNotInMetadata)
        {
            return GetMetadataList(metadata, mandatoryFields, allowFilterOnMandatory, additionalFieldsInMetadata,
                additionalFieldsNotInMetadata);
        }


        protected virtual IEnumerable<BrowseMetadata> GetMetadataList(object metadataObj,
            IEnumerable<string> mandatoryFields, bool allowFilterOnMandatory,
            IDictionary<string, Func<object, BrowseMetadata>> additionalInFields,
            IDictionary<string, Func<object, BrowseMetadata>> additionalNotInFields)
        {
            // A null mandatory list is treated as empty, so no column is then mandatory or
            // filterable.
            var mandatoryFlds = mandatoryFields?.AsEnumerable() ?? new string[] { };

            // The argument must be a MetaDataObject; anything else throws InvalidCastException
            // here.
            var fields = ((MetaDataObject) (PersistentObject) metadataObj).Fields;
            var sharedData = new List<BrowseMetadata>();
            foreach (var field in fields)
            {
                // A matching factory takes precedence over the browsable checks, so even a key or
                // expression field is emitted when one is supplied, and the factory receives the
                // Field itself.
                if (additionalInFields != null && additionalInFields.ContainsKey(((Field) field).Name))
                {
                    sharedData.Add(additionalInFields[((Field) field).Name].Invoke(field));
                }

                else
                if (((Field) field).IsBrowsable &&
                    !((Field) field).IsExpression &&
                    ((Field) field).PropertyDescriptor != null &&
                    !((Field) field).IsDbKey &&
                    !string.IsNullOrWhiteSpace(((Field) field).ActualColumnName))
                {
                    var item = new BrowseMetadata
                    {
                        Name = ((Field) field).Name,
                        IsMandatory = mandatoryFlds.Contains(((Field) field).Name),
                        DataType = ((Field) field).PropertyDescriptor.PropertyType.ToString(),
                        Scale = ((Field) field).Scale,
                        Category = ((Field) field).Category
                    };

                    // Mandatory columns take their position in the mandatory list, and every other
                    // column sorts after them at 200. For mandatory fields ["AccountNumber",
                    // "Name"], Name gets DisplayOrder 1.
                    item.DisplayOrder = mandatoryFlds.Contains(((Field) field).Name)
                        ? Array.FindIndex(mandatoryFlds.ToArray(),
                            x => (((Field) field).Name ?? "") == (x ?? ""))
                        : 200;

                    // Filtering is allowed only on mandatory columns, and on none when
                    // allowFilterOnMandatory is false.
                    item.AllowFilter = allowFilterOnMandatory && item.IsMandatory;
                    if (((Field) field).IsEnumeration)
                    {
                        item.DataType = typeof(string).ToString();
                    }

                    // Analysis code fields and fields without a friendly name show their raw field
                    // name.
                    item.FriendlyName =
                        string.IsNullOrWhiteSpace(((Field) field).FriendlyName) ||
                        ((Field) field).Name.StartsWith("AnalysisCode")
                            ? ((Field) field).Name
                            : ((Field) field).FriendlyName;
                    sharedData.Add(item);
                }
            } // foreach field

            if (additionalNotInFields != null)
                foreach (var additional in additionalNotInFields)
                {
                    // These factories receive the dictionary key rather than a field and are added
                    // in the dictionary's enumeration order.
                    sharedData.Add(additional.Value(additional.Key));
                }

            return sharedData;
        }
    }
}
