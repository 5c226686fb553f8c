/*
 * Analysis code browse whose data depends on the current range: the number inside the range's
 * property name selects which analysis code list the injected service returns. The first item's
 * code then becomes the caption, with a fixed fallback when nothing comes back.
 */
using Prilelia.DTO.Base;
using Prilelia.Excelerator.Types.Browse;
using Microsoft.VisualBasic.CompilerServices;
using System;
using System.Collections.Generic;
using System.Text.RegularExpressions;

namespace Prilelia.Excelerator.Sage200.Browses.Trader
{
    public class AnalysisCodesBrowse : CodeAndNameItemsBrowseNew
    {
        private readonly Func<short, List<CodeAndNameDTO>> _browseService;

        public AnalysisCodesBrowse(Func<short, List<CodeAndNameDTO>> browseService, IBrowseExceleratorBaseParams browseExceleratorBaseParams): base(browseExceleratorBaseParams)
        {
            this._browseService = browseService ?? throw new ArgumentNullException(nameof(browseService));
        }

        protected override string FormCaption
        {
            get { return "Analysis Codes"; }
        }

        protected override bool ShowCode
        {
            get { return false; }
        }

        protected override bool CopyNameToSheet
        {
            get { return true; }
        }

        protected override IList<CodeAndNameDTO> GetData()
        {
            // Makes sure ItemSource exists before the caption is set on it below.
            this.SetItemSource();
            var regex = new Regex(@"\d+");
            // Only the first run of digits is used; for a property name such as Analysis12Extra4,
            // the service is called with 12.
            var data = this._browseService(Conversions.ToShort(regex.Match(this.CurrentRange.PropertyName.Name).Value));

            if (data != null && data.Count > 0)
            {
                this.ItemSource.Caption = data[0].Code;
            }
            else
            {
                this.ItemSource.Caption = "Analysis Codes";
            }

            return data;
        }
    }
}
