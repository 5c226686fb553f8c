/*
 * Builds the metadata for the stock DTO from the attributes on StockBaseDto, then attaches a fixed
 * list of discontinued property names. GetMetaData creates that list, and the two private helpers
 * append to it. Entries therefore come out in order: attachments, then locations, then search
 * categories.
 */
namespace Prilelia.Sage200.Stock.Server {
    using Prilelia.API.Types.Interfaces;
    using Prilelia.API.Types.MetaData;
    using Prilelia.Sage200.Finance.Server.Types;
    using System.Collections.Generic;

    public class MetaDataSource : IMetaDataSource {
        public MetaDataDefinition GetMetaData() {
            MetaDataDefinition data1 = new AttributeBasedMetadataBuilder().GetDTOInformation(typeof(StockBaseDto));
            // A new list replaces whatever the builder set, so every entry added below must come
            // after this assignment or it would be lost.
            data1.DiscontinuedProperties = new List<DiscontinuedProperty>();
            string description = "Attachments cannot be supported in Excelerator";
            // Ten entries, StockDTO.Attachment1 through StockDTO.Attachment10, each with
            // "Discontinued" as the replacement.
            for (int i = 1; i <= 10; i++) {
                data1.DiscontinuedProperties.Add(new DiscontinuedProperty("StockDTO.Attachment" + i, "Discontinued", description));
            }
            this.AddLocationDiscontinedProperties(data1.DiscontinuedProperties);
            this.AddSearchCategoryDiscontinedProperties(data1.DiscontinuedProperties);
            return data1;
        }

        /// <summary>
        /// Appends five entries for each of locations 1 to 5, 25 in all. For example, for i = 2 the
        /// first is StockDTO.Location2.Warehouse, mapped to LocationStockDto.Warehouse. The bin
        /// entry carries the "bins" message and the others carry "locations".
        /// </summary>
        private void AddLocationDiscontinedProperties(List<DiscontinuedProperty> discontinuedProperties) {
            string prefixMessage = "Added to support all the ";
            for (int i = 1; i <= 5; i++) {
                discontinuedProperties.Add(new DiscontinuedProperty("StockDTO.Location" + i + ".Warehouse", "LocationStockDto.Warehouse", prefixMessage + "locations"));
                discontinuedProperties.Add(new DiscontinuedProperty("StockDTO.Location" + i + ".MaximumLevel", "LocationStockDto.MaximumLevel", prefixMessage + "locations"));
                discontinuedProperties.Add(new DiscontinuedProperty("StockDTO.Location" + i + ".MinumumLevel", "LocationStockDto.MinimumLevel", prefixMessage + "locations"));
                discontinuedProperties.Add(new DiscontinuedProperty("StockDTO.Location" + i + ".ReorderLevel", "LocationStockDto.ReorderLevel", prefixMessage + "locations"));
                discontinuedProperties.Add(new DiscontinuedProperty("StockDTO.Location" + i + ".BinDTO.Bin", "BinDTO.Bin", prefixMessage + "bins"));
            }
        }

        /// <summary>
        /// Appends a Value and a Category entry for each of ItemSearch1 to ItemSearch10, 20 in all.
        /// With the earlier loops, the list ends with 55 discontinued entries.
        /// </summary>
        private void AddSearchCategoryDiscontinedProperties(List<DiscontinuedProperty> discontinuedProperties) {
            string prefixMessage = "Added to support all the ";
            for (int i = 1; i <= 10; i++) {
                discontinuedProperties.Add(new DiscontinuedProperty("StockDto.ItemSearch" + i + ".Value", "", prefixMessage + "search categories"));
                discontinuedProperties.Add(new DiscontinuedProperty("StockDto.ItemSearch" + i + ".Category", "", prefixMessage + "search categories"));
            }
        }
    }
}
