/*
 * Builds the Excel layout description for stock items: a tree of display groups, the fields that
 * bind spreadsheet ranges to stock properties, two repeating arrays for extra units and search
 * categories, and the key ranges that identify a row. DefineModuleMetadata is the single entry
 * point. It first reads two sizes from configuration into instance state, then adds all group
 * headings, then calls the section helpers in a fixed order. Later helpers depend on groups and
 * sizes set earlier, and on defaults switched on the shared field list partway through. Most
 * helpers build a private list, then tag and copy each field into the shared list.
 */
using Prilelia.DTO.Base;
using System;
using Prilelia.Excelerator.Types.Interfaces;
using Prilelia.Excelerator.Types.MetaData;
using System.Collections.Generic;
using System.Linq;
using Prilelia.Sage200.Server.Types;
using Prilelia.Sage200.Finance.Server.Types;

namespace Prilelia.Excelerator.Sage200.Services.Stock
{
    /// <summary>
    /// Describes stock items for the Excel layer. Group keys are plain strings that must match
    /// exactly between a group heading and every field or array placed in it, including the
    /// numbered group keys built in loops.
    /// </summary>
    public class StockExcelMetadataSource : MasterExcelMetadataSource<StockDto>
    {
        /// <summary>
        /// Number of additional unit slots. DefineModuleMetadata sets it from configuration and
        /// turns 0 into 5. AddUnitsOfMeasureRanges reads it, so it holds a usable value only after
        /// that first step has run.
        /// </summary>
        private int _unitsArrayLength;

        /// <summary>
        /// All manufacturing fields should be added with this group.
        /// </summary>
        protected virtual string Manufacturing
        {
            // Used both as a group key and as the group name on every manufacturing field. An
            // override therefore moves the group and its fields together, while the display text
            // at the group's creation stays fixed.
            get { return "Manufacturing"; }
        }

        /// <summary>
        /// The maximum amount of Locations to show. Currently defaults to 5. Should not be changed.
        /// </summary>
        public int LocationArrayLength
        {
            get { return 5; }
        }
        /// <summary>
        /// The maximum amount of Bins to show. Currently defaults to 5. Should not be changed.
        /// </summary>
        public int BinArrayLength
        {
            get { return 5; }
        }

        /// <summary>
        /// The amount of Search Categories to show.
        /// </summary>
        private int _searchCategoriesLength { get; set; }

        /// <summary>
        /// Both arguments go straight to the base class. The version delegate is invoked during
        /// DefineModuleMetadata, not here, so it reports the version current at the moment the
        /// layout is built.
        /// </summary>
        public StockExcelMetadataSource(IOptionsConfigurationService optionsConfigurationService, Func<int> versionFunc) 
            : base(optionsConfigurationService, versionFunc) { }

        /// <summary>
        /// Fills the given metadata in one pass. Headings come first, then fields section by
        /// section, then key ranges. A section's group must already exist before fields name it,
        /// and the two configured sizes must be read before the unit and search category helpers
        /// run.
        /// </summary>
        protected override void DefineModuleMetadata(ExcelBasicMetaData metaData)
        {
            // Heading order follows the order of these Add calls. A three-argument group names the
            // key of an already added group as its parent, so a parent must be added before its
            // children.
            var groups = metaData.GroupHeadingsList;
            // Get config Data
            _searchCategoriesLength = OptionsConfigurationService.GetIntegerValue("SearchCategories");
            _unitsArrayLength = OptionsConfigurationService.GetIntegerValue("UnitsArraySize");
            // Add Group Headings
            groups.Add(new ExcelDisplayGroup("Analysis", "Analysis"));
            groups.Add(new ExcelDisplayGroup("SearchCategories", "SearchCategories"));
            groups.Add(new ExcelDisplayGroup("Attachements", "Attachments"));
            groups.Add(new ExcelDisplayGroup("UnitsOfMeasure", "Units Of Measure"));
            // The four unit groups nest under UnitsOfMeasure, which must stay above them in the
            // list.
            groups.Add(new ExcelDisplayGroup("MainBaseUnit", "Base Unit", "UnitsOfMeasure"));
            groups.Add(new ExcelDisplayGroup("ProdGroupBaseUnit", "Sales And Purchase Base Unit", "UnitsOfMeasure"));
            groups.Add(new ExcelDisplayGroup("ProdGroupStockUnit", "Sales And Purchase Stock Unit", "UnitsOfMeasure"));
            groups.Add(new ExcelDisplayGroup("SalesPurchaseUnit", "Sales And Purchase Additional Units", "UnitsOfMeasure"));
            // A configured size of 0 becomes 5. For example, a value of 3 gives groups
            // AdditionalUnit1 to AdditionalUnit3, and 0 gives AdditionalUnit1 to AdditionalUnit5.
            // A negative value is left as is, and the loop below then adds no groups.
            if (_unitsArrayLength == 0) _unitsArrayLength = 5;
            // The key prefix here is the same string as the SubGroup set on the units array in
            // AddUnitsOfMeasureRanges. Both must change together.
            for (int i = 1; i <= _unitsArrayLength; i++)
                groups.Add(new ExcelDisplayGroup("AdditionalUnit" + i, "AdditionalUnit_" + i, "SalesPurchaseUnit"));
            // Only negatives fall back to 5 here. A configured 0 stays 0, which adds no
            // SearchCategory groups and later gives the search category array a length of 0. For
            // example, -1 gives SearchCategory1 to SearchCategory5.
            if (_searchCategoriesLength < 0) _searchCategoriesLength = 5;
            for (int i = 1; i <= _searchCategoriesLength; i++)
                groups.Add(new ExcelDisplayGroup("SearchCategory" + i, "SearchCategory_" + i, "SearchCategories"));
            // The AnalysisCodes group exists only when the version delegate returns 19 or more.
            // AddMetadataFor2016 fills this group under the same test, so the two conditions must
            // stay identical.
            if (_versionFunc() >= 19) groups.Add(new ExcelDisplayGroup("AnalysisCodes", "Analysis Codes", "Analysis"));
            groups.Add(new ExcelDisplayGroup("LandedCost", "Landed Cost"));
            var fields = metaData.MetaDataFields;
            // Set before any field is added, so every field added from here on starts with the
            // base class's blank-range choice unless a helper overrides it.
            fields.DefaultBlankRangeExists = BlankRangesExist;
            // Call order decides the order fields enter the shared list, and which defaults are in
            // force when each is added. Keep new sections in a deliberate place in this sequence.
            AddBatchSerialNumberFields(metaData);
            AddStockItemDetailFields(metaData);
            AddStockNominals(metaData);
            AddLegislativeInformationFields(metaData);
            AddStockSuppliers(metaData);
            AddUnitsOfMeasureRanges(metaData);
            // Runs after the detail fields, so the Barcode field it adds joins the Details group
            // after the fields AddStockItemDetailFields put there.
            if (_versionFunc() >= 19) AddMetadataFor2016(metaData);
            AddStockAlternatives(metaData);
            // Goes into the LandedCost group created just above. It is added directly, so it gets
            // only the list defaults and no tag.
            fields.Add<StockDto>(x => x.LandedCost, HeadDetailInd.Header, "LandedCost");
            AddLocations(metaData);
            AddStockMemos(metaData);
            // From here on the shared list's download-only default is switched on. It covers the
            // comment, manufacturing, balance, search category, spare and company fields added
            // below. Moving a helper call across this line changes whether its fields are added
            // under it.
            fields.DefaultAddDownloadOnly = true;
            AddCommentFields(metaData);
            AddManufacturingFields(metaData);
            // Sort out the balances
            AddStockBalanceFields(metaData);
            // Must run after _searchCategoriesLength has been read and adjusted above, because the
            // array length is copied from it.
            AddSearchCategories(metaData);
            // The only section added with the Detail indicator. Every other field in this class is
            // a header field, apart from the company field below.
            this.AddSpareMetadata<StockDto>(metaData, HeadDetailInd.Detail);
            // Takes the Company property from the base stock type and passes the default
            // HeadDetailInd value with no group. The field is excluded from the mirror download,
            // and its browse column is set on the returned field object.
            fields.Add<StockBaseDto>(x => x.Company, default(HeadDetailInd), null, "Sage Company")
                .DontAddToMirrorDownload().BrowseColumn = "sage_company";
            // The main key is the full property name of the stock code. The two extra keys name
            // the same Warehouse and Bin properties that AddLocations lays out, so these
            // expressions must stay in step with that method.
            metaData.KeyRange = ExUtils.GetFullPropertyName<StockDto>(x => x.Code);
            metaData.ExtraKeyRanges.Add(ExUtils.GetFullPropertyName<LocationStockDto>(x => x.Warehouse));
            metaData.ExtraKeyRanges.Add(ExUtils.GetFullPropertyName<BinDTO>(x => x.Bin));
        }
        /// <summary>
        /// Adds its own Comments group, then two header fields. These fields call BlankRangeExists
        /// with no argument instead of the BlankRangesExist flag used elsewhere, and both allow
        /// line breaks inside a cell.
        /// </summary>
        private static void AddCommentFields(ExcelBasicMetaData metaData)
        {
            metaData.GroupHeadingsList.Add(new ExcelDisplayGroup("Comments", "Comments"));
            var fields = metaData.MetaDataFields;
            fields.Add<StockDto>(x => x.CommentDespatchNote, HeadDetailInd.Header, "Comments").BlankRangeExists().SetAllowNewLineCharacters();
            fields.Add<StockDto>(x => x.CommentPickingList, HeadDetailInd.Header, "Comments").BlankRangeExists().SetAllowNewLineCharacters();
        }

        /// <summary>
        /// Collects the five manufacturing fields in a private list first. The loop can then give
        /// each one the same blank-range setting and Manufacturing tag before copying it into the
        /// shared list, so a new field gets both simply by being added here.
        /// </summary>
        private void AddManufacturingFields(ExcelBasicMetaData metaData)
        {
            var groups = metaData.GroupHeadingsList;
            groups.Add(new ExcelDisplayGroup(Manufacturing, "Manufacturing"));
            var fields = new ExcelBasicMetaDataList();
            fields.Add<StockDto>(x => x.ManufacturingDTO.DefaultWarehouse, HeadDetailInd.Header, Manufacturing, "Default Warehouse");
            fields.Add<StockDto>(x => x.ManufacturingDTO.CostHeading, HeadDetailInd.Header, Manufacturing, "Cost Heading");
            fields.Add<StockDto>(x => x.ManufacturingDTO.ScrapPercent, HeadDetailInd.Header, Manufacturing, "Scrap Percent");
            fields.Add<StockDto>(x => x.ManufacturingDTO.BulkIssue, HeadDetailInd.Header, Manufacturing, "Bulk Issue");
            fields.Add<StockDto>(x => x.ManufacturingDTO.WorksOrderBatchMinQty, HeadDetailInd.Header, Manufacturing, "Min. Order Quantity");
            foreach (var field in fields)
            {
                field.BlankRangeExists(BlankRangesExist); // We want to add a blank range in the initial download, to add an 'adding row' for Download Support.
                // The tag marks the field as belonging to the manufacturing range set. Other
                // helpers use their own RangeTags value in the same way.
                field.SetTags(RangeTags.Manufacturing);
                metaData.MetaDataFields.Add(field);
            }
        }

        /// <summary>
        /// All four balance figures are read-only, and each gets the Balances tag and the class's
        /// blank-range setting. Reuses the private list-then-copy pattern of the manufacturing
        /// section.
        /// </summary>
        private void AddStockBalanceFields(ExcelBasicMetaData metaData)
        {
            var groups = metaData.GroupHeadingsList;
            groups.Add(new ExcelDisplayGroup("Balances", "Stock Balance"));
            var fields = new ExcelBasicMetaDataList();
            fields.Add<StockDto>(x => x.StockBalanceDto.OnOrder, HeadDetailInd.Header, "Balances").SetSpecialProperties(ExcelSpecialProperties.ReadOnly);
            fields.Add<StockDto>(x => x.StockBalanceDto.Allocated, HeadDetailInd.Header, "Balances").SetSpecialProperties(ExcelSpecialProperties.ReadOnly);
            fields.Add<StockDto>(x => x.StockBalanceDto.FreeStock, HeadDetailInd.Header, "Balances").SetSpecialProperties(ExcelSpecialProperties.ReadOnly);
            fields.Add<StockDto>(x => x.StockBalanceDto.TotalInStock, HeadDetailInd.Header, "Balances").SetSpecialProperties(ExcelSpecialProperties.ReadOnly);
            foreach (var field in fields)
            {
                field.BlankRangeExists(BlankRangesExist);
                field.SetTags(RangeTags.Balances);
                metaData.MetaDataFields.Add(field);
            }
        }

        /// <summary>
        /// Both groups nest under Analysis, which DefineModuleMetadata adds first. Fields go
        /// straight into the shared list, so only CountryOfOrigin gets the blank-range setting, and
        /// none are tagged.
        /// </summary>
        private void AddLegislativeInformationFields(ExcelBasicMetaData metaData)
        {
            metaData.GroupHeadingsList.Add(new ExcelDisplayGroup("LegislativeInformation", "Legislative Information", "Analysis"));
            // The group key is spelled StockStakeCycle. The Stock Take Cycle field below uses that
            // exact string and must keep it.
            metaData.GroupHeadingsList.Add(new ExcelDisplayGroup("StockStakeCycle", "Stock Take Cycle", "Analysis"));
            var fields = metaData.MetaDataFields;
            fields.Add<StockDto>(x => x.CommodityCode, HeadDetailInd.Header, "LegislativeInformation", "Commodity Code");
            fields.Add<StockDto>(x => x.CountryOfOrigin, HeadDetailInd.Header, "LegislativeInformation", "Country of Origin(Ireland only)").BlankRangeExists(BlankRangesExist);
            // Weight shows 4 decimal places and the supplementary unit ratio shows 7. This is set
            // through the DecimalPlaces property, not the DecimalPlaces method used for the unit
            // ranges.
            fields.Add<StockDto>(x => x.Weight, HeadDetailInd.Header, "LegislativeInformation").DecimalPlaces = 4;
            fields.Add<StockDto>(x => x.StockTakeCyclePeriod, HeadDetailInd.Header, "StockStakeCycle", "Stock Take Cycle");
            // The three yes/no flags and the WEEE flag also get a shorter range heading through
            // RangeHeading, separate from their longer display text.
            fields.Add<StockDto>(x => x.UseSupplimentaryUnits, HeadDetailInd.Header, "LegislativeInformation", "Use Supplementry Units(Y/N)?").RangeHeading("UseSuppUnits(Y/N)");
            fields.Add<StockDto>(x => x.SuppressMassOnDeclaration, HeadDetailInd.Header, "LegislativeInformation", "Suppress Mass On Declaration(Y/N)?").RangeHeading("SuppMassOnDec(Y/N)");
            fields.Add<StockDto>(x => x.SupplementaryUnitRatio, HeadDetailInd.Header, "LegislativeInformation", "Supplementary Unit Ratio").DecimalPlaces = 7;
            fields.Add<StockDto>(x => x.UseReverseChargeVATRules, HeadDetailInd.Header, "LegislativeInformation", "Use Reverse Charge VAT Rules(Y/N)?").RangeHeading("UseRevChrgVAT(Y/N)");
            fields.Add<StockDto>(x => x.WEEEItem, HeadDetailInd.Header, "LegislativeInformation", "WEEE Item(Y/N)?").RangeHeading("WEEE Item(Y/N)");
        }

        /// <summary>
        /// Static because it uses no instance state. Its fields take only the shared list defaults,
        /// with no tags and no explicit blank-range setting.
        /// </summary>
        private static void AddStockItemDetailFields(ExcelBasicMetaData metaData)
        {
            metaData.GroupHeadingsList.Add(new ExcelDisplayGroup("Details", "Details"));
            var fields = metaData.MetaDataFields;
            fields.Add<StockDto>(x => x.Name, HeadDetailInd.Header, "Details");
            fields.Add<StockDto>(x => x.Description, HeadDetailInd.Header, "Details").SetAllowNewLineCharacters();
            fields.Add<StockDto>(x => x.StockUnit, HeadDetailInd.Header, "Details");
            fields.Add<StockDto>(x => x.Manufacturer, HeadDetailInd.Header, "Details");
            fields.Add<StockDto>(x => x.PartNumber, HeadDetailInd.Header, "Details");
            fields.Add<StockDto>(x => x.TaxCodeShort, HeadDetailInd.Header, "Details");
            fields.Add<StockDto>(x => x.TaxCode, HeadDetailInd.Header, "Details");
            // The tax rate is shown but read-only. The tax codes beside it stay editable.
            fields.Add<StockDto>(x => x.TaxRate, HeadDetailInd.Header, "Details").SetSpecialProperties(ExcelSpecialProperties.ReadOnly);
            fields.Add<StockDto>(x => x.LabelPrintingOptions, HeadDetailInd.Header, "Details");
            fields.Add<StockDto>(x => x.AllowSalesOrders, HeadDetailInd.Header, "Details");
            fields.Add<StockDto>(x => x.AverageBuyingPrice, HeadDetailInd.Header, "Details");
            fields.Add<StockDto>(x => x.UseItemDescriptiononOrdersandInvoices, HeadDetailInd.Header, "Details", "Use item Desc. on Orders and Invoices Y/N");
            fields.Add<StockDto>(x => x.Status, HeadDetailInd.Header, "Details", "Active(Y/N)");
            fields.Add<StockDto>(x => x.InactivationDate, HeadDetailInd.Header, "Details");
            fields.Add<StockDto>(x => x.BOMOption, HeadDetailInd.Header, "Details", "BOM Option");
            fields.Add<StockDto>(x => x.BuiltOrBought, HeadDetailInd.Header, "Details", "Built/Bought");
            // Code is read-only, mandatory and left out of the mirror download. It is also the
            // property used as the key range in DefineModuleMetadata.
            fields
                .Add<StockDto>(x => x.Code, HeadDetailInd.Header, "Details")
                .SetSpecialProperties(ExcelSpecialProperties.ReadOnly)
                .DontAddToMirrorDownload().IsMandatory();
            // Product group code is mandatory as well, and may also appear as a header.
            fields.Add<StockDto>(x => x.ProductGroupCode, HeadDetailInd.Header, "Details").IsMandatory().CanBeHeader();
        }

        /// <summary>
        /// Fifteen batch and serial number settings, each with a long display heading. The loop
        /// gives all of them the blank-range setting and the BatchSerial tag before adding them to
        /// the shared list.
        /// </summary>
        private void AddBatchSerialNumberFields(ExcelBasicMetaData metaData)
        {
            metaData.GroupHeadingsList.Add(new ExcelDisplayGroup("BatchSerialNumbers", "Batch/Serial Numbers"));
            var fields = new ExcelBasicMetaDataList();
            fields.Add<StockDto>(x => x.TraceableType, HeadDetailInd.Header, "BatchSerialNumbers", "Traceable Type");
            fields.Add<StockDto>(x => x.SingleBatch, HeadDetailInd.Header, "BatchSerialNumbers", "Sale from single batch?");
            fields.Add<StockDto>(x => x.AllowDuplicateNumbers, HeadDetailInd.Header, "BatchSerialNumbers", "Allow duplicate numbers?");
            fields.Add<StockDto>(x => x.UsesAlternativeRef, HeadDetailInd.Header, "BatchSerialNumbers", "Use Alternative References?");
            fields.Add<StockDto>(x => x.UsesSellByDates, HeadDetailInd.Header, "BatchSerialNumbers", "Use Sell-By-Dates?");
            fields.Add<StockDto>(x => x.UsesUseByDates, HeadDetailInd.Header, "BatchSerialNumbers", "Use Use-By-Dates?");
            fields.Add<StockDto>(x => x.ShelfLife, HeadDetailInd.Header, "BatchSerialNumbers", "Shelf Life");
            fields.Add<StockDto>(x => x.ShelfLifeType, HeadDetailInd.Header, "BatchSerialNumbers", "Shelf Life Type");
            fields.Add<StockDto>(x => x.BatchSerialRecorded, HeadDetailInd.Header, "BatchSerialNumbers", "Force batch/serial numbers on receipt?");
            fields.Add<StockDto>(x => x.IncludeNosOnCountSheets, HeadDetailInd.Header, "BatchSerialNumbers", "Include individual batch and serial numbers on count sheets.");
            fields.Add<StockDto>(x => x.AutomaticNumberGeneration, HeadDetailInd.Header, "BatchSerialNumbers", "Auto Number Generation");
            fields.Add<StockDto>(x => x.SepCharacter, HeadDetailInd.Header, "BatchSerialNumbers", "Separator Character");
            fields.Add<StockDto>(x => x.AutoGeneratePrefix, HeadDetailInd.Header, "BatchSerialNumbers", "Batch/Serial Number Prefix");
            fields.Add<StockDto>(x => x.NextAvailableNumber, HeadDetailInd.Header, "BatchSerialNumbers", "Next Available Number");
            fields.Add<StockDto>(x => x.AutoGeneratePadding, HeadDetailInd.Header, "BatchSerialNumbers", "Padding Length");
            foreach(var field in fields)
            {
                field.BlankRangeExists(BlankRangesExist); // We want to add a blank range in the initial download, to add an 'adding row' for Download Support.
                field.SetTags(RangeTags.BatchSerial);
                metaData.MetaDataFields.Add(field);
            }
        }

        /// <summary>
        /// Four nominal code groups sit under NominalCodes, which itself sits under Analysis. Each
        /// group gets four fields: account, cost centre, department, and a read-only description.
        /// That makes 16 fields, all tagged Nominals with the class's blank-range setting.
        /// </summary>
        private void AddStockNominals(ExcelBasicMetaData metaData)
        {
            var groups = metaData.GroupHeadingsList;
            groups.Add(new ExcelDisplayGroup("NominalCodes", "Nominal Codes", "Analysis"));
            groups.Add(new ExcelDisplayGroup("StockDefaultNominalCode", "Default Stock", "NominalCodes"));
            groups.Add(new ExcelDisplayGroup("RevenueDefaultNominalCode", "Revenue", "NominalCodes"));
            groups.Add(new ExcelDisplayGroup("AccruedReceiptsDefaultNominalCode", "Receipts", "NominalCodes"));
            groups.Add(new ExcelDisplayGroup("IssuesDefaultNominalCode", "Issues", "NominalCodes"));
            var fields = new ExcelBasicMetaDataList();
            fields.Add<StockDto>(x => x.StockDefaultNominalCode.AccountReference, HeadDetailInd.Header, "StockDefaultNominalCode", "Default Stock Nominal Account");
            fields.Add<StockDto>(x => x.StockDefaultNominalCode.CostCentre, HeadDetailInd.Header, "StockDefaultNominalCode", "Default Stock Cost Centre");
            fields.Add<StockDto>(x => x.StockDefaultNominalCode.Department, HeadDetailInd.Header, "StockDefaultNominalCode", "Default Stock Department");
            fields.Add<StockDto>(x => x.StockDefaultNominalCode.Description, HeadDetailInd.Header, "StockDefaultNominalCode", "Default Stock Description").SetSpecialProperties(ExcelSpecialProperties.ReadOnly);
            fields.Add<StockDto>(x => x.RevenueDefaultNominalCode.AccountReference, HeadDetailInd.Header, "RevenueDefaultNominalCode", "Revenue Nominal Account");
            fields.Add<StockDto>(x => x.RevenueDefaultNominalCode.CostCentre, HeadDetailInd.Header, "RevenueDefaultNominalCode", "Revenue Cost Centre");
            fields.Add<StockDto>(x => x.RevenueDefaultNominalCode.Department, HeadDetailInd.Header, "RevenueDefaultNominalCode", "Revenue Department");
            fields.Add<StockDto>(x => x.RevenueDefaultNominalCode.Description, HeadDetailInd.Header, "RevenueDefaultNominalCode", "Revenue Description").SetSpecialProperties(ExcelSpecialProperties.ReadOnly);
            fields.Add<StockDto>(x => x.AccruedReceiptsDefaultNominalCode.AccountReference, HeadDetailInd.Header, "AccruedReceiptsDefaultNominalCode", "Receipts Nominal Account");
            fields.Add<StockDto>(x => x.AccruedReceiptsDefaultNominalCode.CostCentre, HeadDetailInd.Header, "AccruedReceiptsDefaultNominalCode", "Receipts Cost Centre");
            fields.Add<StockDto>(x => x.AccruedReceiptsDefaultNominalCode.Department, HeadDetailInd.Header, "AccruedReceiptsDefaultNominalCode", "Receipts Department");
            fields.Add<StockDto>(x => x.AccruedReceiptsDefaultNominalCode.Description, HeadDetailInd.Header, "AccruedReceiptsDefaultNominalCode", "Receipts Description").SetSpecialProperties(ExcelSpecialProperties.ReadOnly);
            fields.Add<StockDto>(x => x.IssuesDefaultNominalCode.AccountReference, HeadDetailInd.Header, "IssuesDefaultNominalCode", "Issues Nominal Account");
            fields.Add<StockDto>(x => x.IssuesDefaultNominalCode.CostCentre, HeadDetailInd.Header, "IssuesDefaultNominalCode", "Issues Cost Centre");
            fields.Add<StockDto>(x => x.IssuesDefaultNominalCode.Department, HeadDetailInd.Header, "IssuesDefaultNominalCode", "Issues Department");
            fields.Add<StockDto>(x => x.IssuesDefaultNominalCode.Description, HeadDetailInd.Header, "IssuesDefaultNominalCode", "Issues Description").SetSpecialProperties(ExcelSpecialProperties.ReadOnly);
            foreach (var field in fields)
            {
                field.BlankRangeExists(BlankRangesExist); // We want to add a blank range in the initial download, to add an 'adding row' for Download Support.
                field.SetTags(RangeTags.Nominals);
                metaData.MetaDataFields.Add(field);
            }
        }

        /// <summary>
        /// The parameter is the whole metadata object, despite its name. Ten memo groups nest under
        /// Memos, and each gets two fields built from the same helper entry.
        /// </summary>
        private void AddStockMemos(ExcelBasicMetaData metaDataFields)
        {
            var groups = metaDataFields.GroupHeadingsList;
            groups.Add(new ExcelDisplayGroup("Memos", "Memos"));
            groups.Add(new ExcelDisplayGroup("Memo1", "Memo 1", "Memos"));
            groups.Add(new ExcelDisplayGroup("Memo2", "Memo 2", "Memos"));
            groups.Add(new ExcelDisplayGroup("Memo3", "Memo 3", "Memos"));
            groups.Add(new ExcelDisplayGroup("Memo4", "Memo 4", "Memos"));
            groups.Add(new ExcelDisplayGroup("Memo5", "Memo 5", "Memos"));
            groups.Add(new ExcelDisplayGroup("Memo6", "Memo 6", "Memos"));
            groups.Add(new ExcelDisplayGroup("Memo7", "Memo 7", "Memos"));
            groups.Add(new ExcelDisplayGroup("Memo8", "Memo 8", "Memos"));
            groups.Add(new ExcelDisplayGroup("Memo9", "Memo 9", "Memos"));
            groups.Add(new ExcelDisplayGroup("Memo10", "Memo 10", "Memos"));
            var fields = new ExcelBasicMetaDataList();
            // Each entry pairs a memo slot with its position and group key. The position feeds the
            // numbered headings, so Position 3 gives "Memo Text3" and "IsActive3".
            var memos = new List<ExcelMetadataSourceHelper<StockDto>>()
            {
                new ExcelMetadataSourceHelper<StockDto>{ Position = 1, GroupHeading = "Memo1", Expression = x => x.Memo1},
                new ExcelMetadataSourceHelper<StockDto>{ Position = 2, GroupHeading = "Memo2", Expression = x => x.Memo2},
                new ExcelMetadataSourceHelper<StockDto>{ Position = 3, GroupHeading = "Memo3", Expression = x => x.Memo3},
                new ExcelMetadataSourceHelper<StockDto>{ Position = 4, GroupHeading = "Memo4", Expression = x => x.Memo4},
                new ExcelMetadataSourceHelper<StockDto>{ Position = 5, GroupHeading = "Memo5", Expression = x => x.Memo5},
                new ExcelMetadataSourceHelper<StockDto>{ Position = 6, GroupHeading = "Memo6", Expression = x => x.Memo6},
                new ExcelMetadataSourceHelper<StockDto>{ Position = 7, GroupHeading = "Memo7", Expression = x => x.Memo7},
                new ExcelMetadataSourceHelper<StockDto>{ Position = 8, GroupHeading = "Memo8", Expression = x => x.Memo8},
                new ExcelMetadataSourceHelper<StockDto>{ Position = 9, GroupHeading = "Memo9", Expression = x => x.Memo9},
                new ExcelMetadataSourceHelper<StockDto>{ Position = 10, GroupHeading = "Memo10", Expression = x => x.Memo10},
            };
            foreach (var memo in memos)
            {
                // CreateExpression joins the entry's memo accessor with the inner MemoDTO
                // property, giving one field expression per memo. The text field always allows
                // blank ranges and line breaks, while IsActive follows the BlankRangesExist flag.
                fields.Add(ExUtils.CreateExpression<StockDto, MemoDTO>(memo.Expression, x => x.MemoText), HeadDetailInd.Header, memo.GroupHeading, string.Format("Memo Text{0}", memo.Position)).BlankRangeExists().SetAllowNewLineCharacters();
                fields.Add(ExUtils.CreateExpression<StockDto, MemoDTO>(memo.Expression, x => x.IsActive), HeadDetailInd.Header, memo.GroupHeading, string.Format("IsActive{0}", memo.Position)).BlankRangeExists(BlankRangesExist);
            }
            // Unlike the other sections, this loop only tags the fields. The blank-range choice
            // was already made for each field as it was added above.
            foreach(var field in fields)
            {
                field.SetTags(RangeTags.Memos);
                metaDataFields.MetaDataFields.Add(field);
            }
        }
        /// <summary>
        /// Five alternatives, each with three fields built by joining the slot accessor to an
        /// AlternativeDto property, 15 fields in all. The item name is read-only, while the code
        /// and preferred flag stay editable.
        /// </summary>
        private void AddStockAlternatives(ExcelBasicMetaData metaDataFields)
        {
            var groups = metaDataFields.GroupHeadingsList;
            groups.Add(new ExcelDisplayGroup("Alternatives", "Alternatives"));
            groups.Add(new ExcelDisplayGroup("Alternative1", "Alternative 1", "Alternatives"));
            groups.Add(new ExcelDisplayGroup("Alternative2", "Alternative 2", "Alternatives"));
            groups.Add(new ExcelDisplayGroup("Alternative3", "Alternative 3", "Alternatives"));
            groups.Add(new ExcelDisplayGroup("Alternative4", "Alternative 4", "Alternatives"));
            groups.Add(new ExcelDisplayGroup("Alternative5", "Alternative 5", "Alternatives"));
            var fields = new ExcelBasicMetaDataList();
            var alts = new List<ExcelMetadataSourceHelper<StockDto>>()
            {
                new ExcelMetadataSourceHelper<StockDto>{ Position = 1, GroupHeading = "Alternative1", Expression = x => x.Alternative1},
                new ExcelMetadataSourceHelper<StockDto>{ Position = 2, GroupHeading = "Alternative2", Expression = x => x.Alternative2},
                new ExcelMetadataSourceHelper<StockDto>{ Position = 3, GroupHeading = "Alternative3", Expression = x => x.Alternative3},
                new ExcelMetadataSourceHelper<StockDto>{ Position = 4, GroupHeading = "Alternative4", Expression = x => x.Alternative4},
                new ExcelMetadataSourceHelper<StockDto>{ Position = 5, GroupHeading = "Alternative5", Expression = x => x.Alternative5},
            };
            foreach (var alt in alts)
            {
                fields.Add(ExUtils.CreateExpression<StockDto, AlternativeDto>(alt.Expression, x => x.AlternativeStockItemCode), HeadDetailInd.Header, alt.GroupHeading);
                fields.Add(ExUtils.CreateExpression<StockDto, AlternativeDto>(alt.Expression, x => x.AlternativeStockItemName), HeadDetailInd.Header, alt.GroupHeading).SetSpecialProperties(ExcelSpecialProperties.ReadOnly);
                fields.Add(ExUtils.CreateExpression<StockDto, AlternativeDto>(alt.Expression, x => x.AlternativePreferred), HeadDetailInd.Header, alt.GroupHeading);
            }
            foreach (var field in fields)
            {
                field.BlankRangeExists(BlankRangesExist);
                field.SetTags(RangeTags.Alternatives);
                metaDataFields.MetaDataFields.Add(field);
            }
        }
        /// <summary>
        /// Five supplier slots, each with 14 fields, 70 in all, built by joining the slot accessor
        /// to a SuppliersDTO property. Every field gets the class's blank-range setting and the
        /// Suppliers tag.
        /// </summary>
        private void AddStockSuppliers(ExcelBasicMetaData metaDataFields)
        {
            var groups = metaDataFields.GroupHeadingsList;
            groups.Add(new ExcelDisplayGroup("Suppliers", "Suppliers"));
            groups.Add(new ExcelDisplayGroup("Supplier1", "Supplier 1", "Suppliers"));
            groups.Add(new ExcelDisplayGroup("Supplier2", "Supplier 2", "Suppliers"));
            groups.Add(new ExcelDisplayGroup("Supplier3", "Supplier 3", "Suppliers"));
            groups.Add(new ExcelDisplayGroup("Supplier4", "Supplier 4", "Suppliers"));
            groups.Add(new ExcelDisplayGroup("Supplier5", "Supplier 5", "Suppliers"));
            var fields = new ExcelBasicMetaDataList();
            var suppliers = new List<ExcelMetadataSourceHelper<StockDto>>()
            {
                new ExcelMetadataSourceHelper<StockDto>{ Position = 1, GroupHeading = "Supplier1", Expression = x => x.Supplier1},
                new ExcelMetadataSourceHelper<StockDto>{ Position = 2, GroupHeading = "Supplier2", Expression = x => x.Supplier2},
                new ExcelMetadataSourceHelper<StockDto>{ Position = 3, GroupHeading = "Supplier3", Expression = x => x.Supplier3},
                new ExcelMetadataSourceHelper<StockDto>{ Position = 4, GroupHeading = "Supplier4", Expression = x => x.Supplier4},
                new ExcelMetadataSourceHelper<StockDto>{ Position = 5, GroupHeading = "Supplier5", Expression = x => x.Supplier5},
            };
            foreach(var supplier in suppliers)
            {
                // Each heading puts the field name and the slot label on two lines. For example,
                // slot 3's lead time reads "Lead Time", a line break, then "Supplier 3".
                var suffix = string.Format("Supplier {0}", supplier.Position);
                fields.Add(ExUtils.CreateExpression<StockDto, SuppliersDTO>(supplier.Expression, x => x.AccountReference),
                        HeadDetailInd.Header, supplier.GroupHeading, "Account Reference" + Environment.NewLine + suffix);
                fields.Add(ExUtils.CreateExpression<StockDto, SuppliersDTO>(supplier.Expression, x => x.IsPreferred),
                        HeadDetailInd.Header, supplier.GroupHeading, "Is Preferred" + Environment.NewLine + suffix);
                fields.Add(ExUtils.CreateExpression<StockDto, SuppliersDTO>(supplier.Expression, x => x.SupplierStockCode),
                        HeadDetailInd.Header, supplier.GroupHeading, "Supplier Stock Code" + Environment.NewLine + suffix);
                fields.Add(ExUtils.CreateExpression<StockDto, SuppliersDTO>(supplier.Expression, x => x.LeadTime),
                        HeadDetailInd.Header, supplier.GroupHeading, "Lead Time" + Environment.NewLine + suffix);
                fields.Add(ExUtils.CreateExpression<StockDto, SuppliersDTO>(supplier.Expression, x => x.LeadTimeUnit),
                        HeadDetailInd.Header, supplier.GroupHeading, "Lead Time Unit" + Environment.NewLine + suffix);
                fields.Add(ExUtils.CreateExpression<StockDto, SuppliersDTO>(supplier.Expression, x => x.UsualOrderQuantity),
                        HeadDetailInd.Header, supplier.GroupHeading, "Usual Order Quantity" + Environment.NewLine + suffix);
                fields.Add(ExUtils.CreateExpression<StockDto, SuppliersDTO>(supplier.Expression, x => x.MinimumOrderQuantity),
                        HeadDetailInd.Header, supplier.GroupHeading, "Minimum Order Quantity" + Environment.NewLine + suffix);
                fields.Add(ExUtils.CreateExpression<StockDto, SuppliersDTO>(supplier.Expression, x => x.SupplierListPrice),
                        HeadDetailInd.Header, supplier.GroupHeading, "Supplier List Price" + Environment.NewLine + suffix);
                fields.Add(ExUtils.CreateExpression<StockDto, SuppliersDTO>(supplier.Expression, x => x.ListPriceExpiryDate),
                        HeadDetailInd.Header, supplier.GroupHeading, "List Price Expiry Date" + Environment.NewLine + suffix);
                fields.Add(ExUtils.CreateExpression<StockDto, SuppliersDTO>(supplier.Expression, x => x.LastOrderPrice),
                        HeadDetailInd.Header, supplier.GroupHeading, "Last Order Price" + Environment.NewLine + suffix);
                fields.Add(ExUtils.CreateExpression<StockDto, SuppliersDTO>(supplier.Expression, x => x.PriceSource),
                        HeadDetailInd.Header, supplier.GroupHeading, "Price Source" + Environment.NewLine + suffix);
                fields.Add(ExUtils.CreateExpression<StockDto, SuppliersDTO>(supplier.Expression, x => x.CountryOfOrigin),
                        HeadDetailInd.Header, supplier.GroupHeading, "Country Of Origin" + Environment.NewLine + suffix);
                // Short name and post code are shown for reference only and are read-only. The
                // other twelve supplier fields are editable.
                fields.Add(ExUtils.CreateExpression<StockDto, SuppliersDTO>(supplier.Expression, x => x.ShortName),
                        HeadDetailInd.Header, supplier.GroupHeading, "Short Name" + Environment.NewLine + suffix).SetSpecialProperties(ExcelSpecialProperties.ReadOnly);
                fields.Add(ExUtils.CreateExpression<StockDto, SuppliersDTO>(supplier.Expression, x => x.PostCode),
                        HeadDetailInd.Header, supplier.GroupHeading, "Post Code" + Environment.NewLine + suffix).SetSpecialProperties(ExcelSpecialProperties.ReadOnly);
            }
            foreach (var field in fields)
            {
                field.BlankRangeExists(BlankRangesExist);
                field.SetTags(RangeTags.Suppliers);
                metaDataFields.MetaDataFields.Add(field);
            }
        }
        /// <summary>
        /// Adds warehouse and bin fields straight to the shared list, bound to LocationStockDto and
        /// BinDTO rather than the stock item. They get no tags, and because this runs before
        /// download-only is switched on, that default does not apply to them.
        /// </summary>
        private void AddLocations(ExcelBasicMetaData metadata)
        {
            metadata.GroupHeadingsList.Add(new ExcelDisplayGroup("Locations", "Locations"));
            var fields = metadata.MetaDataFields;
            // The warehouse is read-only and may appear as a header. Its property is also one of
            // the extra key ranges set in DefineModuleMetadata.
            fields.Add<LocationStockDto>(x => x.Warehouse, HeadDetailInd.Header, "Locations", "Warehouse").CanBeHeader()
                .SetSpecialProperties(ExcelSpecialProperties.ReadOnly);
            fields.Add<LocationStockDto>(x => x.MaximumLevel, HeadDetailInd.Header, "Locations", "Maximum Level" + Environment.NewLine + "(Warehouse)");
            fields.Add<LocationStockDto>(x => x.MinimumLevel, HeadDetailInd.Header, "Locations", "Minimum Level" + Environment.NewLine + "(Warehouse)");
            fields.Add<LocationStockDto>(x => x.ReorderLevel, HeadDetailInd.Header, "Locations", "Reorder Level" + Environment.NewLine + "(Warehouse)");
            // The four per-warehouse balance figures are read-only, while the three stock levels
            // above them stay editable.
            fields.Add<LocationStockDto>(x => x.StockBalanceDto.Allocated, HeadDetailInd.Header, "Locations", "Allocated" + Environment.NewLine + "(Warehouse)").SetSpecialProperties(ExcelSpecialProperties.ReadOnly);
            fields.Add<LocationStockDto>(x => x.StockBalanceDto.OnOrder, HeadDetailInd.Header, "Locations", "On Order" + Environment.NewLine + "(Warehouse )").SetSpecialProperties(ExcelSpecialProperties.ReadOnly);
            fields.Add<LocationStockDto>(x => x.StockBalanceDto.TotalInStock, HeadDetailInd.Header, "Locations", "Total in Stock" + Environment.NewLine + "(Warehouse)").SetSpecialProperties(ExcelSpecialProperties.ReadOnly);
            fields.Add<LocationStockDto>(x => x.StockBalanceDto.FreeStock, HeadDetailInd.Header, "Locations", "Free Stock" + Environment.NewLine + "(Warehouse)").SetSpecialProperties(ExcelSpecialProperties.ReadOnly);
            // The bin field matches the second extra key range in DefineModuleMetadata.
            fields.Add<BinDTO>(x => x.Bin, HeadDetailInd.Header, "Locations", "Bin Used" + Environment.NewLine + "(Warehouse)");
            fields.Add<BinDTO>(x => x.AllocationPriority, HeadDetailInd.Header, "Locations", "Alloc. Priority" + Environment.NewLine + "(Bins)");
        }
        /// <summary>
        /// Fills the unit groups that DefineModuleMetadata created. The fixed units go in as plain
        /// fields, and the additional units as an array whose length comes from _unitsArrayLength.
        /// </summary>
        private void AddUnitsOfMeasureRanges(ExcelBasicMetaData metaData)
        {
            var fields = metaData.MetaDataFields;
            // Base Unit
            fields.Add<StockDto>(x => x.BaseUnit.UnitName, HeadDetailInd.Header, "MainBaseUnit", "Base Unit").SetTags(RangeTags.Units);
            // The base unit precision shows 5 decimal places. It passes a second heading string,
            // unlike the other unit fields.
            fields.Add<StockDto>(x => x.BaseUnit.UnitPrecision, HeadDetailInd.Header, "MainBaseUnit", "Stock/base ratio", "Stock/base ratio").DecimalPlaces(5).SetTags(RangeTags.Units);
            // Product Group Base Unit
            fields.Add<StockDto>(x => x.ProductGroupBaseUnit.UnitName, HeadDetailInd.Header, "ProdGroupBaseUnit", "Sales And Purchase Base Unit").SetTags(RangeTags.Units);
            // How many base units make up each sales and purchase unit is shown but read-only, for
            // both the base and the stock unit.
            fields.Add<StockDto>(x => x.ProductGroupBaseUnit.MultipleOfBaseUnit, HeadDetailInd.Header, "ProdGroupBaseUnit", "Unit Is Made Of(Readonly)").SetTags(RangeTags.Units).SetSpecialProperties(ExcelSpecialProperties.ReadOnly);
            fields.Add<StockDto>(x => x.ProductGroupBaseUnit.UnitPrecision, HeadDetailInd.Header, "ProdGroupBaseUnit").DecimalPlaces(5).SetTags(RangeTags.Units);
            // Product Group Stock Unit
            fields.Add<StockDto>(x => x.ProductGroupStockUnit.UnitName, HeadDetailInd.Header, "ProdGroupStockUnit", "Sales And Purchase Stock Unit").SetTags(RangeTags.Units);
            fields.Add<StockDto>(x => x.ProductGroupStockUnit.MultipleOfBaseUnit, HeadDetailInd.Header, "ProdGroupStockUnit", "Unit Is Made Of(Readonly)").SetTags(RangeTags.Units).SetSpecialProperties(ExcelSpecialProperties.ReadOnly);
            fields.Add<StockDto>(x => x.ProductGroupStockUnit.UnitPrecision, HeadDetailInd.Header, "ProdGroupStockUnit").DecimalPlaces(5).SetTags(RangeTags.Units);
            // Sales And Purchase Units
            fields.Add<StockDto>(x => x.SalesAndPurchaseUnits, HeadDetailInd.Header, "SalesPurchaseUnit").SetTags(RangeTags.Units);
            // Sales And Purchase Additional Units
            var arrayMetaData = metaData.ExcelArrayMetaDataList;
            var listItem = arrayMetaData.Add<StockDto>(x => x.SalesAndPurchaseUnits);
            // A positive size is copied across. For example, a configured 3 gives three elements
            // with AdditionalUnit1 to AdditionalUnit3. If no positive size is available and the
            // new item's length is still 0, the next line sets it to 5.
            if (_unitsArrayLength > 0) listItem.ArrayLength = _unitsArrayLength;
            if (listItem.ArrayLength == 0) listItem.ArrayLength = 5;
            // Must equal the prefix of the AdditionalUnit groups built in DefineModuleMetadata.
            listItem.SubGroup = "AdditionalUnit";
            // Each element carries four fields: unit name, multiple of base unit and precision at
            // 5 places each, and the own-price flag. All are tagged Units.
            listItem.ExcelBasicMetaDataList.Add<StockUnitUOM>(x => x.UnitName, HeadDetailInd.Header, "AdditionalUnit").SetTags(RangeTags.Units);
            listItem.ExcelBasicMetaDataList.Add<StockUnitUOM>(x => x.MultipleOfBaseUnit, HeadDetailInd.Header, "AdditionalUnit").DecimalPlaces(5).SetTags(RangeTags.Units);
            listItem.ExcelBasicMetaDataList.Add<StockUnitUOM>(x => x.UnitPrecision, HeadDetailInd.Header, "AdditionalUnit").DecimalPlaces(5).SetTags(RangeTags.Units);
            listItem.ExcelBasicMetaDataList.Add<StockUnitUOM>(x => x.UseOwnPrice, HeadDetailInd.Header, "AdditionalUnit").SetTags(RangeTags.Units);
        }

        /// <summary>
        /// Adds the search category collection as a field and as an array. Each element has a
        /// Category and a Value field, both tagged Categories.
        /// </summary>
        private void AddSearchCategories(ExcelBasicMetaData metaData)
        {
            var fields = metaData.MetaDataFields;
            fields.Add<StockDto>(x => x.SearchCategories, HeadDetailInd.Header, "SearchCategories");
            var arrayMetaData = metaData.ExcelArrayMetaDataList;
            var listItem = arrayMetaData.Add<StockDto>(x => x.SearchCategories);
            // Copied without a fallback. The configured 0 left in place by DefineModuleMetadata
            // gives an array of length 0, while a configured 2 gives elements in groups
            // SearchCategory1 and SearchCategory2.
            listItem.ArrayLength = _searchCategoriesLength;
            listItem.SubGroup = "SearchCategory";
            listItem.ExcelBasicMetaDataList.Add<ItemSearchDTO>(x => x.Category, HeadDetailInd.Header, "SearchCategory").SetTags(RangeTags.Categories);
            listItem.ExcelBasicMetaDataList.Add<ItemSearchDTO>(x => x.Value, HeadDetailInd.Header, "SearchCategory").SetTags(RangeTags.Categories);
        }
        /// <summary>
        /// Called only when the version delegate returns 19 or more. It adds Barcode to the
        /// existing Details group with an unconditional blank range, then twenty analysis code
        /// fields in the AnalysisCodes group, which exists only under the same version test.
        /// </summary>
        private void AddMetadataFor2016(ExcelBasicMetaData metaData)
        {
            // Barcode
            metaData.MetaDataFields.Add<StockDto>(x => x.Barcode, HeadDetailInd.Header, "Details").BlankRangeExists();
            // Analysis Codes tweeking
            var fields = metaData.MetaDataFields;
            var analysis = new ExcelBasicMetaDataList();
            analysis.Add<StockDto>(x => x.AnalysisCodes.AnalysisCode1, HeadDetailInd.Header, "AnalysisCodes");
            analysis.Add<StockDto>(x => x.AnalysisCodes.AnalysisCode2, HeadDetailInd.Header, "AnalysisCodes");
            analysis.Add<StockDto>(x => x.AnalysisCodes.AnalysisCode3, HeadDetailInd.Header, "AnalysisCodes");
            analysis.Add<StockDto>(x => x.AnalysisCodes.AnalysisCode4, HeadDetailInd.Header, "AnalysisCodes");
            analysis.Add<StockDto>(x => x.AnalysisCodes.AnalysisCode5, HeadDetailInd.Header, "AnalysisCodes");
            analysis.Add<StockDto>(x => x.AnalysisCodes.AnalysisCode6, HeadDetailInd.Header, "AnalysisCodes");
            analysis.Add<StockDto>(x => x.AnalysisCodes.AnalysisCode7, HeadDetailInd.Header, "AnalysisCodes");
            analysis.Add<StockDto>(x => x.AnalysisCodes.AnalysisCode8, HeadDetailInd.Header, "AnalysisCodes");
            analysis.Add<StockDto>(x => x.AnalysisCodes.AnalysisCode9, HeadDetailInd.Header, "AnalysisCodes");
            analysis.Add<StockDto>(x => x.AnalysisCodes.AnalysisCode10, HeadDetailInd.Header, "AnalysisCodes");
            analysis.Add<StockDto>(x => x.AnalysisCodes.AnalysisCode11, HeadDetailInd.Header, "AnalysisCodes");
            analysis.Add<StockDto>(x => x.AnalysisCodes.AnalysisCode12, HeadDetailInd.Header, "AnalysisCodes");
            analysis.Add<StockDto>(x => x.AnalysisCodes.AnalysisCode13, HeadDetailInd.Header, "AnalysisCodes");
            analysis.Add<StockDto>(x => x.AnalysisCodes.AnalysisCode14, HeadDetailInd.Header, "AnalysisCodes");
            analysis.Add<StockDto>(x => x.AnalysisCodes.AnalysisCode15, HeadDetailInd.Header, "AnalysisCodes");
            analysis.Add<StockDto>(x => x.AnalysisCodes.AnalysisCode16, HeadDetailInd.Header, "AnalysisCodes");
            analysis.Add<StockDto>(x => x.AnalysisCodes.AnalysisCode17, HeadDetailInd.Header, "AnalysisCodes");
            analysis.Add<StockDto>(x => x.AnalysisCodes.AnalysisCode18, HeadDetailInd.Header, "AnalysisCodes");
            analysis.Add<StockDto>(x => x.AnalysisCodes.AnalysisCode19, HeadDetailInd.Header, "AnalysisCodes");
            analysis.Add<StockDto>(x => x.AnalysisCodes.AnalysisCode20, HeadDetailInd.Header, "AnalysisCodes");
            // Each analysis code field gets the class's blank-range setting and the Analysis tag
            // before joining the shared list, in order from code 1 to code 20.
            foreach (var field in analysis)
            {
                field.BlankRangeExists(BlankRangesExist);
                field.SetTags(RangeTags.Analysis);
                fields.Add(field);
            }
        }
    }
}
