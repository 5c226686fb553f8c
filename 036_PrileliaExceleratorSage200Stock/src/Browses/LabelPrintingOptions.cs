/*
 * Shows label printing options from the stock API in a code-and-name browse, with ShowCode turned
 * off and CopyNameToSheet turned on.
 */
using System;
using System.Collections.Generic;
using Autofac;
using Prilelia.DTO.Base;
using Prilelia.Excelerator.Sage200.Browses;
using Prilelia.Excelerator.Sage200.Stock.Browses;
using Prilelia.Excelerator.Types.Browse;
using Prilelia.Sage200.Finance.Types;

namespace Prilelia.Excelerator.Sage200.Stock.Browses;

public class LabelPrintingOptions : CodeAndNameItemsBrowseNew
{
    private readonly IStockAPI _stockAPI;

    public LabelPrintingOptions(IStockAPI stockAPI, IBrowseExceleratorBaseParams browseExceleratorBaseParams) : base(browseExceleratorBaseParams)
    {
        _stockAPI = stockAPI ?? throw new ArgumentNullException(nameof(stockAPI));
    }

    protected override string FormCaption => "Label printing options";
    /// <summary>
    /// Both flags are overrides read by the base browse. Apart from the caption and the data
    /// source, they are the only behaviour this class changes.
    /// </summary>
    protected override bool ShowCode => false;
    protected override bool CopyNameToSheet => true;

    protected override IList<CodeAndNameDTO> GetData()
    {
        return _stockAPI.GetLabelPrintingOptions();
    }
}
