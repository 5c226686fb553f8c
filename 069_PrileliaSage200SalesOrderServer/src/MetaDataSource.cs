using Prilelia.API.Common.MetaData;
using Prilelia.API.Types;
using Prilelia.API.Types.Interfaces;
using Prilelia.API.Types.MetaData;
using Prilelia.Sage200.Finance.Server.Types.SalesOrder;

namespace Prilelia.Sage200.SalesOrder.Server
{
    /// <summary>
    /// The meta-data <see cref="IMetaDataSource"/> implementation for sales orders
    /// </summary>
    public class MetaDataSource : IMetaDataSource
    {
        /// <summary>
        /// Gets the meta data for the sales order
        /// </summary>
        /// <returns><see cref="MetaDataDefinition"/></returns>
        public virtual MetaDataDefinition GetMetaData() {

            // The metadata is built from SalesOrderBaseDTO, so a mandatory flag added to that DTO
            // is cleared here as well.
            MetaDataDefinition metaData = DTOUtils.GetDTOInformation(typeof(SalesOrderBaseDTO));
            //
            // Only the Account field stays mandatory.
            //
            foreach (MetaDataField f in metaData)
            {
                // The name match is exact and case-sensitive, so renaming the Account property
                // makes every field optional.
                if ((f.IsMandatory) && (f.Name != "Account"))
                {
                    f.IsMandatory = false;
                }
            }
            return metaData;
        }
    }
}
