/*
 * Builds the column layout that the spreadsheet layer uses for bill-of-materials sheets. Each call
 * to GetMetaData creates a new ExcelBasicMetaData and replaces its display groups with a header
 * group and a detail group. It then registers header fields from BOMHeaderDTO and line fields from
 * BOMDetailDTO under those groups. The four browse properties are read when GetMetaData runs, so
 * they must be assigned first; any left null is attached to its field as null. The component
 * warehouse and component code detail columns are then named as key ranges.
 */
using Prilelia.IxleVo.Finance.Types.BOM;
using Prilelia.Excelerator.Types.Browse;
using Prilelia.Excelerator.Types.Interfaces;
using Prilelia.Excelerator.Types.MetaData;

namespace Prilelia.Excelerator.BOM
{
    public class BOMExcelMetaDataSource:IExcelMetaDataSource
    {

        /// <summary>
        /// Identifiers that tie each registered field to its display group; the second
        /// ExcelDisplayGroup argument is only the visible heading text.
        /// </summary>
        public const string HeaderGroup = "HeaderGroup";
        public const string DetailGroup = "DetailGroup";

        public IBrowse StockCodes { get; set; }
        public IBrowse ComponentWarehouse { get; set; }
        public IBrowse ComponentCode { get; set; }
        public IBrowse ComponentUnit { get; set; }

        public ExcelBasicMetaData GetMetaData()
        {
            ExcelBasicMetaData metaData = new ExcelBasicMetaData();
            metaData.HasDownloadOnlyRanges = false;
            var groupHeadings = metaData.GroupHeadingsList;
            // Clearing first means the list holds exactly the two groups added next, whatever it
            // held after construction.
            groupHeadings.Clear();
            groupHeadings.Add(new ExcelDisplayGroup(HeaderGroup,"Header Ranges"));
            groupHeadings.Add(new ExcelDisplayGroup(DetailGroup,"Detail Ranges"));
            
            var categoryList = metaData.MetaDataFields;
            // Warehouse and Product share the StockCodes browse. Its CopyResults writes both
            // columns, and the line's ComponentUnit, from a single picked stock code.
            var bomProgramField = categoryList.Add<BOMHeaderDTO>(x => x.Warehouse, HeadDetailInd.Head, HeaderGroup);
            bomProgramField.BrowseObject = this.StockCodes;
            var productField  =categoryList.Add<BOMHeaderDTO>(x=>x.Product,HeadDetailInd.Head, HeaderGroup);
            productField.BrowseObject = this.StockCodes;
            categoryList.Add<BOMHeaderDTO>(x => x.AlphaCode, HeadDetailInd.Head,HeaderGroup);
            categoryList.Add<BOMHeaderDTO>(x => x.Description, HeadDetailInd.Head, HeaderGroup);
            categoryList.Add<BOMHeaderDTO>(x => x.Instruction1, HeadDetailInd.Head, HeaderGroup);
            categoryList.Add<BOMHeaderDTO>(x => x.Instruction2, HeadDetailInd.Head, HeaderGroup);
            categoryList.Add<BOMHeaderDTO>(x => x.Instruction3, HeadDetailInd.Head, HeaderGroup);
            categoryList.Add<BOMHeaderDTO>(x => x.Instruction4, HeadDetailInd.Head, HeaderGroup);
            categoryList.Add<BOMHeaderDTO>(x => x.SecurityClass, HeadDetailInd.Head, HeaderGroup);
            categoryList.Add<BOMHeaderDTO>(x => x.SecurityReference, HeadDetailInd.Head, HeaderGroup);
            categoryList.Add<BOMHeaderDTO>(x => x.DrawingNumber, HeadDetailInd.Head, HeaderGroup);
            categoryList.Add<BOMHeaderDTO>(x => x.SecondDrawingNumber, HeadDetailInd.Head, HeaderGroup);
            categoryList.Add<BOMHeaderDTO>(x => x.RevisionNumber, HeadDetailInd.Head, HeaderGroup);
            categoryList.Add<BOMHeaderDTO>(x => x.SecondRevisionNumber, HeadDetailInd.Head, HeaderGroup);
            categoryList.Add<BOMHeaderDTO>(x => x.RevisionDate, HeadDetailInd.Head, HeaderGroup);
            categoryList.Add<BOMHeaderDTO>(x => x.PhantomAssembly, HeadDetailInd.Head, HeaderGroup);
            categoryList.Add<BOMDetailDTO>(x => x.SequenceNumber, HeadDetailInd.Head, DetailGroup);
            // Add returns the field entry, so the browse can be attached in the same statement.
            // The ComponentWarehouse and ComponentCode browses each fill warehouse, code,
            // description and unit together, whichever column the pick starts from.
            categoryList.Add<BOMDetailDTO>(x => x.ComponentWarehouse, HeadDetailInd.Head, DetailGroup).BrowseObject = this.ComponentWarehouse;
            categoryList.Add<BOMDetailDTO>(x => x.ComponentCode, HeadDetailInd.Head, DetailGroup).BrowseObject = this.ComponentCode;
            categoryList.Add<BOMDetailDTO>(x => x.ComponentDescription, HeadDetailInd.Head, DetailGroup);
            categoryList.Add<BOMDetailDTO>(x => x.ComponentUnit, HeadDetailInd.Head, DetailGroup).BrowseObject = this.ComponentUnit;
            categoryList.Add<BOMDetailDTO>(x => x.UsageQuantity, HeadDetailInd.Head, DetailGroup);
            categoryList.Add<BOMDetailDTO>(x => x.ComponentReference, HeadDetailInd.Head, DetailGroup);
       categoryList.Add<BOMDetailDTO>(x => x.ComponentRevisionNumber, HeadDetailInd.Head, DetailGroup);
       categoryList.Add<BOMDetailDTO>(x => x.ComponentStage, HeadDetailInd.Head, DetailGroup);
            
            categoryList.Add<BOMDetailDTO>(x => x.ComponentIssueNo, HeadDetailInd.Head, DetailGroup);
            categoryList.Add<BOMDetailDTO>(x => x.ComponentFormula, HeadDetailInd.Head, DetailGroup);
            categoryList.Add<BOMDetailDTO>(x => x.DecimalPlaces, HeadDetailInd.Head, DetailGroup);
            categoryList.Add<BOMDetailDTO>(x => x.ExpiryDate, HeadDetailInd.Head, DetailGroup);
            categoryList.Add<BOMDetailDTO>(x => x.UnitWeight, HeadDetailInd.Head, DetailGroup);
            categoryList.Add<BOMDetailDTO>(x => x.ScrapPercentage, HeadDetailInd.Head, DetailGroup);
        categoryList.Add<BOMDetailDTO>(x => x.PercentageBOM, HeadDetailInd.Head, DetailGroup);
			
			
            // KeyRange takes the full property path built from the ComponentWarehouse lambda, and
            // ComponentCode is appended to ExtraKeyRanges, so both component columns act as key
            // ranges.
            metaData.KeyRange = ExUtils.GetFullPropertyName<BOMDetailDTO>(x => x.ComponentWarehouse);
             metaData.ExtraKeyRanges.Add<BOMDetailDTO>(x=>x.ComponentCode);
            return metaData;
        }
        
    }
}
