/*
 * Base for short fixed lists of code-and-name entries. GetData builds a new ValueList on each load
 * and lets the subclass fill it in AddValues. A chosen entry writes its Code into the current
 * range. FilterRecord returns null, so entered text never resolves to a single entry through that
 * path.
 */
using System.Collections;
using System.Collections.Generic;
using Prilelia.DTO.Base;
using Prilelia.Excelerator.Types.Browse;
using Prilelia.Excelerator.Types.Interfaces;

namespace Prilelia.Excelerator.UI.BrowseCore
{
    public abstract class SimpleBrowseKeyValue : SimpleBrowseBase<CodeAndNameDTO>
    {
        /// <summary>
        /// Replaced by every GetData call, so AddValues always appends to an empty list.
        /// </summary>
        protected List<CodeAndNameDTO> ValueList;

        protected SimpleBrowseKeyValue(IBrowseExceleratorBaseParams browseExceleratorBaseParams) : base(browseExceleratorBaseParams)
        {
        }

        protected override IList FilterRecord(string value, IList<CodeAndNameDTO> checkValueInItems)
        {
            return null;
        }

        protected override IList<CodeAndNameDTO> GetData()
        {
            ValueList = new List<CodeAndNameDTO>();
            AddValues();
            return ValueList;
        }

        protected override void CopyResults(int lineIndex, CodeAndNameDTO resultSet)
        {
            SpreadsheetIOAPI.PutValue(lineIndex, this.CurrentRange, resultSet.Code);
        }

        protected override bool IsMultiSelectionAllowed { get; set; }

        protected abstract void AddValues();
    }
}
