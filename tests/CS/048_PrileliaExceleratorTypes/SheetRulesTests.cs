/*
 * Checks the sheet rules in the types assembly with no workbook or server. The rules covered are
 * exception messages, sheet-scoped range names, the priority RangeNameMerger gives to its naming
 * sources, download-only mirror fields, property names taken from expressions and array names,
 * range status lookups, and the size check across a transaction's detail ranges. OrderDTO and
 * OrderLineDTO exist only to give the expression-based helpers a typed path such as Line.Qty.
 */
using System.Collections.Generic;
using Prilelia.API.Types.MetaData;
using Prilelia.DTO.Base;
using ExceleratorException = Prilelia.Excelerator.Types.Exceptions.ExceleratorException;
using ExceleratorMandatoryDataMissing = Prilelia.Excelerator.Types.Exceptions.ExceleratorMandatoryDataMissing;
using ExceleratorStringOverrunException = Prilelia.Excelerator.Types.Exceptions.ExceleratorStringOverrunException;
using Prilelia.Excelerator.Types.Metadata;
using Prilelia.Excelerator.Types.MetaData;
using Prilelia.Excelerator.Types.Ranges;
using Xunit;

namespace Prilelia.Tests.ExceleratorTypes
{
    public class OrderLineDTO
    {
        public decimal Qty { get; set; }
    }

    public class OrderDTO
    {
        public string Reference { get; set; }
        public OrderLineDTO Line { get; set; }
    }

    public class SheetRulesTests
    {
        /// <summary>
        /// Builds a field whose range name is the type and property joined by a dot, for example
        /// "Order.Qty". Its description falls back to the property name when none is given.
        /// </summary>
        private static ExcelMetaDataField Field(string dtoType, string name, HeadDetailInd indicator, string description = null)
        {
            var field = new ExcelMetaDataField(new MetaDataField(0, 10, description ?? name, false, false, dtoType, name, PropertyType.String, false, false, 0));
            field.ExcelData.PropertyName = new PropertyName(dtoType, name);
            field.ExcelData.HeaderDetailIndicator = indicator;
            field.RangeName = dtoType + "." + name;
            return field;
        }

        [Fact]
        public void ErrorMessagesNameTheRangeAndLine()
        {
            // A blank range name leaves the bare message; a name adds " - " and the name; a line
            // number gives the range in quotes and "at line:7".
            Assert.Equal("Mandatory value is missing", new ExceleratorMandatoryDataMissing(" ").Message);
            Assert.Equal("Mandatory value is missing - Order.Qty", new ExceleratorMandatoryDataMissing("Order.Qty").Message);
            Assert.Equal("Mandatory value is missing - range 'Order.Qty' at line:7", new ExceleratorMandatoryDataMissing("Order.Qty", 7).Message);

            var overrun = new ExceleratorStringOverrunException("Order.Reference", 3, "ABCDEFGHIJKLMNOPQRSTUVWXYZ", 10);
            // The message shows only the first 17 letters, "ABCDEFGHIJKLMNOPQ", followed by "...".
            // The full 26-letter text and the range are kept in the exception's Data.
            Assert.StartsWith("Text ABCDEFGHIJKLMNOPQ... found", overrun.Message);
            Assert.Equal("ABCDEFGHIJKLMNOPQRSTUVWXYZ", overrun.Data["Text found:"]);
            Assert.Equal("Order.Reference", overrun.Data["range"]);
        }

        [Fact]
        public void SheetScopedRangeNamesUseTheCorrectedSheetName()
        {
            var sheet = "Q1 Data-A&B";
            var names = new ExcelRangeNames(() => sheet);
            // The space, dash and ampersand in "Q1 Data-A&B" each become an underscore, and "__"
            // separates the sheet from the range name.
            Assert.Equal("Q1_Data_A_B__Order.Qty", names.FullRangeName("Order.Qty"));
            sheet = "2024";
            // The name is read through the function each time, so changing the variable changes
            // the result. A sheet name starting with a digit, such as "2024", gets a leading
            // underscore.
            Assert.Equal("_2024__Order.Qty", names.FullRangeName("Order.Qty"));
            names.UsingSheetRangeNames = false;
            // With sheet range names off, the range name comes back unchanged.
            Assert.Equal("Order.Qty", names.FullRangeName("Order.Qty"));
        }

        [Fact]
        public void MergedRangeNameFollowsThePriorityOfTheNamingRules()
        {
            var api = new MetaDataField(0, 10, "Quantity", false, false, "OrderDTO", "Qty", PropertyType.Decimal, false, false, 0);
            var basic = new ExcelBasicMetaDataField("OrderDTO.Qty", "OverrideQty", HeadDetailInd.Detail, "Qty", "Lines", "OldQty{0}");
            var map = new Dictionary<string, string> { { "Order.Qty", "MappedQty" } };

            // With the first two flags set, the basic field's override name wins over the
            // previous-name and map rules, and the merger reports distinct range names.
            var merger = new RangeNameMerger(true, true, false, "Prev_", map) { TypeNameMap = new Dictionary<string, string>() };
            Assert.Equal("OverrideQty", merger.MergeMetaData(basic, api, "Order").RangeName);
            Assert.True(merger.UsesDistinctRangeNames);

            // With only the third flag set, the previous-name prefix is put before the basic
            // field's old name, giving "Prev_OldQty{0}".
            merger = new RangeNameMerger(false, false, true, "Prev_", map) { TypeNameMap = new Dictionary<string, string>() };
            Assert.Equal("Prev_OldQty{0}", merger.MergeMetaData(basic, api, "Order").RangeName);

            // With all flags off, the map entry keyed "Order.Qty" names the range.
            merger = new RangeNameMerger(false, false, false, "Prev_", map) { TypeNameMap = new Dictionary<string, string>() };
            Assert.Equal("MappedQty", merger.MergeMetaData(basic, api, "Order").RangeName);

            merger = new RangeNameMerger(false, false, false, "Prev_", new Dictionary<string, string>())
            {
                TypeNameMap = new Dictionary<string, string> { { "Order", "SalesOrder" } }
            };
            // With no basic field and an empty map, the type map renames "Order" to "SalesOrder"
            // in the range name only. The property name stays "Order.Qty", and the description
            // comes from the API field.
            var merged = merger.MergeMetaData(null, api, "Order");
            Assert.Equal("SalesOrder.Qty", merged.RangeName);
            Assert.Equal("Order.Qty", merged.PropertyName.FullName());
            Assert.Equal("Quantity", merged.ExcelData.Description);

            api.IsReadonly = true;
            // A read-only API field is marked download-only when merged.
            Assert.Equal(ExcelSpecialProperties.IsDownloadOnly, merger.MergeMetaData(basic, api, "Order").ExcelData.SpecialProperties);
        }

        [Fact]
        public void DownloadMirrorIsAReadOnlyCopyInTheDownloadGroup()
        {
            var field = Field("Order", "Qty", HeadDetailInd.Detail);
            field.IsMandatory = true;
            field.ExcelData.DisplayGroup = "Lines";

            // The mirror appends "Download" to both the range name and the display group, and it
            // is read-only, not mandatory and flagged as a mirror. The original field keeps its
            // property name.
            var mirror = field.AddDownloadMetaDataField();

            Assert.Equal("Order.QtyDownload", mirror.RangeName);
            Assert.Equal("LinesDownload", mirror.ExcelData.DisplayGroup);
            Assert.True(mirror.IsReadonly);
            Assert.False(mirror.IsMandatory);
            Assert.True(mirror.IsMirroredDownloadOnlyRange);
            Assert.Equal(ExcelSpecialProperties.IsDownloadOnly, mirror.ExcelData.SpecialProperties);
            Assert.Equal("Order.Qty", field.PropertyName.FullName());
            // A blank group name maps to "MainDownloadGroup".
            Assert.Equal("MainDownloadGroup", ExcelMetaDataField.DownloadOnlyGroupName(" "));
        }

        [Fact]
        public void PropertyNamesComeFromExpressionsAndArrayNames()
        {
            // The expression's path is prefixed with the root type's name.
            Assert.Equal("OrderDTO.Line.Qty", ExUtils.GetFullPropertyName<OrderDTO>(o => o.Line.Qty));
            var array = new ArrayPropNameBuilder("Order.Lines_2.Qty");
            // "Lines_2" splits at the underscore into the array property "Lines" and index 2, and
            // FullName rebuilds the same string.
            Assert.Equal(("Order", "Lines", 2, "Qty"), (array.BaseType, array.ArrayPropertyName, array.ArrayIndex, array.PropertyName));
            Assert.Equal("Order.Lines_2.Qty", array.FullName);
            // An array segment with no "_index" suffix throws.
            Assert.ThrowsAny<System.Exception>(() => new ArrayPropNameBuilder("Order.Lines.Qty"));
            // The heading splits the property name at capitals and before the digit, but keeps
            // "VAT" whole.
            Assert.Equal("VAT Rate On Line 2", new ExcelBasicMetaDataField("Order.VATRateOnLine2").RangeHeading);
        }

        [Fact]
        public void RangeLookupsFindPresentRangesAndReportMissingOnes()
        {
            var status = new RangeGroupStatusDTO();
            // The status list holds only OrderDTO's Line.Qty, with a size of 5; Reference is
            // absent.
            status.StatusList.Add(new RangeStatus(new PropertyName("OrderDTO", "Line.Qty"), 5));

            Assert.True(status.PropertyExistsOnChild<OrderDTO, OrderLineDTO>(o => o.Line, l => l.Qty));
            Assert.True(status.PropertyExists("OrderDTO.Line.Qty"));
            Assert.False(status.PropertyExists<OrderDTO>(o => o.Reference));
            // Item throws, rather than returning null, for a range the list does not hold, and the
            // message names that range.
            var missing = Assert.Throws<ExceleratorException>(() => status.StatusList.Item<OrderDTO>(o => o.Reference));
            Assert.Equal("Attempt to access excel range: OrderDTO.Reference that does not exist on the list", missing.Message);

            // After SetRangeNotExists, the lookup reports Line.Qty missing even though its entry
            // was added.
            status.SetRangeNotExists(status, new PropertyName("OrderDTO", "Line.Qty"));
            Assert.False(status.PropertyExists("OrderDTO.Line.Qty"));
        }

        [Fact]
        public void DetailRangesOfOneTransactionMustHaveTheSameSize()
        {
            var meta = new ExcelMetaDataDTO();
            meta.Add(Field("Order", "Reference", HeadDetailInd.None));
            meta.Add(Field("Line", "Qty", HeadDetailInd.Detail, "Quantity"));
            meta.Add(Field("Line", "Price", HeadDetailInd.Detail));
            meta.TransactionGroups.Add(new GroupMetaData { Level = 0, TypeName = "Order", Description = "Order" });
            // The header Order sits at level 0, and both Qty and Price are detail fields of Line
            // at level 1.
            meta.TransactionGroups.Add(new GroupMetaData { Level = 1, TypeName = "Line", Description = "Lines" });

            var status = new RangeGroupStatusDTO();
            status.StatusList.Add(new RangeStatus(new PropertyName("Order", "Reference"), 1));
            status.StatusList.Add(new RangeStatus(new PropertyName("Line", "Qty"), 5));
            // Qty has 5 lines and Price 3, so the two detail ranges of level 1 disagree.
            status.StatusList.Add(new RangeStatus(new PropertyName("Line", "Price"), 3));

            var warnings = status.CheckRangeSizes(meta);

            // Exactly one warning and one validation error are raised for the mismatch, both
            // naming Price.
            var mismatch = Assert.Single(warnings);
            Assert.Equal("TransactionLevelDifferentSizes", mismatch.MessageId);
            Assert.Equal("Range Price has a different size from another detail size ranges.", mismatch.Description);
            var sameLevel = Assert.Single(status.ValidationErrors);
            Assert.Equal("Range Price and Line.Qty have the same transaction level but have different sizes", sameLevel.Description);
            // Level 1's size and LargestRangeSize are both 3, Price's size, not Qty's 5. Level 0,
            // which has no detail range, stays at -1, and Price is the multi-line range found
            // present.
            Assert.Equal(3, status.GroupSizes[1]);
            Assert.Equal(-1, status.GroupSizes[0]);
            Assert.Equal(3, status.LargestRangeSize);
            Assert.Equal("Price", status.GetMultiLinePresentRange().Name);
        }
    }
}
