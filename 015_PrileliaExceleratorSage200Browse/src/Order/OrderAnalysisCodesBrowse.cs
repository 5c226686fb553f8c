/*
 * Browses the values of one order analysis code. GetData takes the code number from the current
 * range's property name and passes it to the supplied delegate. It returns that code's values, or
 * an empty list when the delegate returns null. CopyResults writes only the chosen value's Name
 * into the current range.
 */
using Prilelia.DTO.Base;
using Prilelia.DTO.Base.Interfaces;
using Prilelia.DTO.Base.Models;
using Prilelia.Excelerator.Sage200.Browses.SL;
using Prilelia.Excelerator.Types.Browse;
using Prilelia.Sage200.Finance.Server.Types;
using System;
using System.Collections.Generic;
using System.Text.RegularExpressions;
using System.Windows;
using Microsoft.VisualBasic.CompilerServices;

namespace Prilelia.Excelerator.Sage200.Browses.Order
{
    public class OrderAnalysisCodesBrowse : CodeAndNameItemsBrowseNew
    {
        private readonly Func<Int16, AnalysisCodeDto> _browseService;

        public OrderAnalysisCodesBrowse(Func<Int16, AnalysisCodeDto> browseService,
            IBrowseExceleratorBaseParams browseExceleratorBaseParams)
            : base(browseExceleratorBaseParams)
        {
            _browseService = browseService ?? throw new ArgumentNullException("browseService");
        }

        protected override IList<CodeAndNameDTO> GetData()
        {
            SetItemSource();

            var regEx = new Regex(@"\d+");
            // The first digit run of the property name is converted to Int16, so a name ending in
            // 3 requests analysis code 3. A name with no digits, or a number beyond the Int16
            // range, gives nothing convertible.
            var analysisCode = _browseService.Invoke(Conversions.ToShort((regEx.Match(CurrentRange.PropertyName.Name).Value)));
            IList<CodeAndNameDTO> ans = analysisCode != null ? analysisCode.Values : new List<CodeAndNameDTO>();
            ItemSource.Caption = "Analysis Codes";
            return ans;
        }

        protected override string FormCaption => "Analysis Codes";

        protected override void CopyResults(int lineIndex, CodeAndNameDTO resultSet)
        {
            SpreadsheetIOAPI.PutValue(lineIndex, CurrentRange.RangeName, resultSet.Name);
        }
    }
}
