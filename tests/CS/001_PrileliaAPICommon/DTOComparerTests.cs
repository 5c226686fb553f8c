/*
 * Tests DTOComparer and DTOUtils.CompareMergeDTO on TestLineDTO and on a DTO holding a list of
 * lines. A changed field is expected to be reported with its old value, its new value and its
 * property path. Floating-point rounding noise and properties named in IgnoreProperties are
 * expected to give no difference. List fields are compared by their item counts, with a null list
 * counted as 0. Merging copies values into the lines that both lists hold.
 */
using Prilelia.API.Common.MetaData;
using System.Collections.Generic;
using Prilelia.API.Types;
using Prilelia.DTO.Base.Attributes;
using Xunit;

namespace Prilelia.Tests.APICommon
{
    public class TestBinsDTO
    {
        /// <summary>
        /// Flagged IsCollection, so the tests below expect Bins to be compared by its item count
        /// rather than item by item.
        /// </summary>
        [DTOField("Bins", SpecialProperties.IsCollection)]
        public List<TestLineDTO> Bins { get; set; }
    }

    public class DTOComparerTests
    {
        [Fact]
        public void ChangedFieldIsFoundWithItsPath()
        {
            var existing = new TestLineDTO { Code = "A1", Price = 2.5 };
            var changed = new TestLineDTO { Code = "B2", Price = 2.5 };

            var results = new DTOComparer<TestLineDTO>().CompareDTO(existing, changed);

            var difference = Assert.Single(results.Differences);
            Assert.Equal(DTODifferenceType.NewValueNotEqualExistingValue, difference.DifferenceType);
            Assert.Equal("A1", difference.ExistingValue);
            Assert.Equal("B2", difference.NewValue);
            // CreateObjectList turns the differences into property paths; a top-level field's path
            // is just its name.
            Assert.Equal(new[] { "Code" }, DTOComparer.CreateObjectList(results.Differences));
        }

        [Fact]
        public void RoundingNoiseAndIgnoredPropertiesAreNoDifference()
        {
            // In double arithmetic 0.1 + 0.2 gives 0.30000000000000004, so this checks that the
            // comparer treats it as equal to 0.3.
            var existing = new TestLineDTO { Code = "A1", Price = 0.1 + 0.2 };
            var same = new TestLineDTO { Code = "A1", Price = 0.3 };
            Assert.Empty(new DTOComparer<TestLineDTO>().CompareDTO(existing, same).Differences);

            var changed = new TestLineDTO { Code = "B2", Price = 0.4 };
            // With Code ignored, the only difference left is Price, which goes from 0.1 + 0.2 to
            // 0.4.
            var comparer = new DTOComparer<TestLineDTO> { IgnoreProperties = new System.Collections.Generic.List<string> { "Code" } };
            var difference = Assert.Single(comparer.CompareDTO(existing, changed).Differences);
            Assert.Equal("Price", difference.PropAttrInf.PropInfo.Name);
        }

        [Fact]
        public void AListLeftEmptyOnOneRecordIsACountDifference()
        {
            var withBins = new TestBinsDTO { Bins = new List<TestLineDTO> { new TestLineDTO() } };
            // A record whose Bins is null, compared with one holding a single bin, gives one count
            // difference of 0 to 1. Two records that are both null give no difference.
            var difference = Assert.Single(new DTOComparer<TestBinsDTO>().CompareDTO(new TestBinsDTO(), withBins).Differences);
            Assert.Equal(new object[] { 0, 1 }, new[] { difference.ExistingValue, difference.NewValue });
            Assert.Empty(new DTOComparer<TestBinsDTO>().CompareDTO(new TestBinsDTO(), new TestBinsDTO()).Differences);
        }

        [Fact]
        public void MergingIntoAShorterListRecordsTheCountAndMergesTheLinesBothHold()
        {
            var existing = new TestBinsDTO { Bins = new List<TestLineDTO> { new TestLineDTO { Code = "A1" }, new TestLineDTO { Code = "B2" } } };
            var changed = new TestBinsDTO { Bins = new List<TestLineDTO> { new TestLineDTO() } };
            // existing has two lines and changed has one, so the only difference reported is the
            // count, 2 to 1. changed's single line then takes Code A1 from existing's first line,
            // and that merged value is not reported as a difference.
            var difference = Assert.Single(DTOUtils.CompareMergeDTO(existing, changed));
            Assert.Equal(new object[] { 2, 1 }, new[] { difference.ExistingValue, difference.NewValue });
            Assert.Equal("A1", changed.Bins[0].Code);
        }
    }
}
