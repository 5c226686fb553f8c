/*
 * Builds the quotation field metadata from the fields of QuotationBaseDTO and then adds six extra
 * fields, each tagged with the QuotationDTO type name as both its base type and its key root.
 */
using Prilelia.API.Common.MetaData;
using Prilelia.Sage200.Finance.Server.Types.SalesOrder.Header;
using Prilelia.API.Types.MetaData;
using Prilelia.API.Types.Interfaces;

namespace Prilelia.Sage200.SalesOrder.Server
{
    public class QuotationMetaDataSource : IMetaDataSource
    {
        public virtual MetaDataDefinition GetMetaData()
        {
            // The callback gets the list built from the DTO type and appends the extra fields in
            // this order; CreateMetadata supplies each field's description and data length.
            return DTOUtils.GetDTOInformation(typeof(Prilelia.Sage200.Finance.Server.Types.SalesOrder.QuotationBaseDTO), mdList =>
            {
                mdList.Add(CreateMetadata("OpportunityID", "Opportunity ID", 10));
                mdList.Add(CreateMetadata("OpportunityDescription", "Opportunity Description", 50));
                mdList.Add(CreateMetadata("TeamId", "Team Id", 0));
                mdList.Add(CreateMetadata("TeamDescription", "Team Description", 0));
                mdList.Add(CreateMetadata("Owner", "Owner", 100));
                mdList.Add(CreateMetadata("CustomerContact", "Contact Person", 100));
            });
        }

        /// <summary>
        /// The int length is narrowed to short; every length passed here, from 0 to 100, fits
        /// without change.
        /// </summary>
        private CustomMetaDataField CreateMetadata(string name, string description, int dataLength)
        {
            return new CustomMetaDataField
            {
                BaseDTOType = typeof(QuotationDTO).Name,
                KeyRoot = typeof(QuotationDTO).Name,
                DataLength = (short)dataLength,
                Description = description,
                Name = name,
            };
        }
    }
}
