/*
 * Adds a record's spare ranges as an extension method on MetaDataSourceBase. It registers a parent
 * Spare Fields group with four child groups, then builds the twelve spare ranges of T in a
 * separate list. Each range is tagged before being moved into metaData. The source argument is
 * never read; it only lets the call be written as source.AddSpareMetadata<T>(...).
 */
using Prilelia.DTO.Base;
using Prilelia.Excelerator.Types.MetaData;
using Prilelia.Sage200.Server.Types;

namespace Prilelia.Excelerator.Sage200.Services
{
    /// <summary>
    /// Adds a record's spare fields (three each of dates, texts, numbers and flags) under the
    /// Spare Fields group, tagged as spare data so the download fetches them.
    /// </summary>
    public static class SpareExcelMetaDataSource
    {
        /// <summary>
        /// All twelve ranges take the one headDetailInd given, so the spare fields are either all
        /// header ranges or all line ranges.
        /// </summary>
        public static void AddSpareMetadata<T>(this MetaDataSourceBase source, ExcelBasicMetaData metaData, HeadDetailInd headDetailInd)
            where T : ISpareDataFields
        {
            var groups = metaData.GroupHeadingsList;
            // The parent group is given no parent argument; the four groups below name it as
            // theirs.
            groups.Add(new ExcelDisplayGroup(SpareFieldsNames.SpareFields, "Spare Fields"));
            groups.Add(new ExcelDisplayGroup(SpareFieldsNames.SpareDates, "Spare Dates", SpareFieldsNames.SpareFields));
            groups.Add(new ExcelDisplayGroup(SpareFieldsNames.SpareTexts, "Spare Texts", SpareFieldsNames.SpareFields));
            groups.Add(new ExcelDisplayGroup(SpareFieldsNames.SpareNumbers, "Spare Numbers", SpareFieldsNames.SpareFields));
            groups.Add(new ExcelDisplayGroup(SpareFieldsNames.SpareBits, "Spare Flags", SpareFieldsNames.SpareFields));

            // Building the ranges in their own list lets each be tagged before it joins
            // metaData.MetaDataFields.
            var spare = new ExcelBasicMetaDataList();
            spare.Add<T>(x => x.SpareData.SpareDate1, headDetailInd, SpareFieldsNames.SpareDates);
            spare.Add<T>(x => x.SpareData.SpareDate2, headDetailInd, SpareFieldsNames.SpareDates);
            spare.Add<T>(x => x.SpareData.SpareDate3, headDetailInd, SpareFieldsNames.SpareDates);
            spare.Add<T>(x => x.SpareData.SpareText1, headDetailInd, SpareFieldsNames.SpareTexts);
            spare.Add<T>(x => x.SpareData.SpareText2, headDetailInd, SpareFieldsNames.SpareTexts);
            spare.Add<T>(x => x.SpareData.SpareText3, headDetailInd, SpareFieldsNames.SpareTexts);
            spare.Add<T>(x => x.SpareData.SpareNumber1, headDetailInd, SpareFieldsNames.SpareNumbers);
            spare.Add<T>(x => x.SpareData.SpareNumber2, headDetailInd, SpareFieldsNames.SpareNumbers);
            spare.Add<T>(x => x.SpareData.SpareNumber3, headDetailInd, SpareFieldsNames.SpareNumbers);
            spare.Add<T>(x => x.SpareData.SpareBit1, headDetailInd, SpareFieldsNames.SpareBits);
            spare.Add<T>(x => x.SpareData.SpareBit2, headDetailInd, SpareFieldsNames.SpareBits);
            spare.Add<T>(x => x.SpareData.SpareBit3, headDetailInd, SpareFieldsNames.SpareBits);
            // The ranges are appended in the order built: dates 1–3, texts 1–3, numbers 1–3, then
            // flags 1–3.
            foreach (var field in spare)
            {
                field.SetTags(RangeTags.SpareData);
                metaData.MetaDataFields.Add(field);
            }
        }
    }
}
