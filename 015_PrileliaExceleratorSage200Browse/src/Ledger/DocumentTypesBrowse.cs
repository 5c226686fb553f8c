/*
 * Offers a fixed pick list of two document types, Invoice and CreditNote, and narrows it as the
 * user types by matching the trimmed text inside each Code.
 */
using Prilelia.DTO.Base;
using Prilelia.Excelerator.Types.Browse;
using System.Collections.Generic;
using System.Linq;

namespace Prilelia.Excelerator.Sage200.Browses.Ledger
{
    public class DocumentTypesBrowse : CodeAndNameItemsBrowseNew
    {
        public DocumentTypesBrowse(IBrowseExceleratorBaseParams browseExceleratorBaseParams) : base(browseExceleratorBaseParams)
        {
        }

        protected override string FormCaption => "Document Types";

        /// <summary>
        /// Matching is a case-sensitive substring test on Code after trimming the input, so "
        /// Credit " keeps only CreditNote while "credit" keeps neither.
        /// </summary>
        protected override System.Collections.IList FilterRecord(string value, IList<CodeAndNameDTO> checkValueInItems)
        {
            return checkValueInItems.Where((a) => a.Code.Contains(value.Trim())).ToList();
        }

        protected override IList<CodeAndNameDTO> GetData()
        {
            var list = new List<CodeAndNameDTO>();

            list.Add(new CodeAndNameDTO { Code = "Invoice", Name = "Invoice" });
            list.Add(new CodeAndNameDTO { Code = "CreditNote", Name = "CreditNote" });

            ItemSource.Items = list;

            return list;
        }

        protected override bool ShowCode => false;

    }
}
