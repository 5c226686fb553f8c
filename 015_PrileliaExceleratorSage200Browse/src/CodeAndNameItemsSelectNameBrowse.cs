/*
 * Abstract code-and-name browse that uses the Name, not the code, as the item's key. Both the
 * primary column value and the value written back into the sheet's current range come from the
 * DTO's Name.
 */
using Prilelia.DTO.Base;
using Prilelia.Excelerator.Types.Browse;

namespace Prilelia.Excelerator.Sage200.Browses
{
    public abstract class CodeAndNameItemsSelectNameBrowse : CodeAndNameItemsBrowseNew
    {
        public CodeAndNameItemsSelectNameBrowse(IBrowseExceleratorBaseParams  browseExceleratorBaseParams) : base(browseExceleratorBaseParams)
        {
        }

        protected override string PrimaryColumnValue(CodeAndNameDTO dto)
        {
            return dto.Name;
        }

        protected override void CopyResults(int lineIndex, CodeAndNameDTO resultSet)
        {
            SpreadsheetIOAPI.PutValue(lineIndex, CurrentRange.RangeName, resultSet.Name);
        }
    }
}
