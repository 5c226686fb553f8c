/*
 * Shared base for the search category browses. GetSearchCategories reads the current row's product
 * code, and its product group code when the sheet has that column. It then fetches categories from
 * the stock API and turns each failure case into an exception with a user-facing message. On
 * selection, results go either to a caller-supplied delegate or through the base copy.
 */
using System;
using System.Collections.Generic;
using Prilelia.DTO.Base;
using Prilelia.DTO.Base.Models;
using Prilelia.Excelerator.Types.Browse;
using Prilelia.Excelerator.Types.Exceptions;
using Prilelia.Excelerator.Types.Interfaces;
using Prilelia.Excelerator.Types.MetaData;
using Prilelia.Excelerator.UI.BrowseCore;
using Prilelia.Sage200.Server.Types;
using Prilelia.Sage200.Types;
using Prilelia.Sage200.Finance.Server.Types;
using Prilelia.Sage200.Finance.Server.Types.Stock;
using Prilelia.Sage200.Finance.Types;
using Microsoft.VisualBasic.CompilerServices;

// ReSharper disable once CheckNamespace - We want this class to be in the Browses Namespace

namespace Prilelia.Excelerator.Sage200.Stock.Browses;

public abstract class SearchCategoriesBase : AdvBrowseKeyValue
{
           
           
    private readonly IStockAPI _stockAPI;

           
    /// <summary>
    /// This is the signature of the callback that receives the selected stock items in place of the
    /// normal sheet copy.
    /// </summary>
    public delegate void ExceleratorMethod(List<StockDto> stocks);

    public SearchCategoriesBase(IStockAPI stockAPI, IBrowseExceleratorBaseParams browseExceleratorBaseParams) : base(browseExceleratorBaseParams)
    {
        _stockAPI = stockAPI ?? throw new ArgumentNullException(nameof(stockAPI));
    }


    /// <summary>
    /// When this is set, InternalCopyResults hands the selection to the callback instead of calling
    /// the base copy.
    /// </summary>
    public ExceleratorMethod MethodToInvoke { get; set; }

    protected virtual CategoriesDTO GetSearchCategories()
    {
        string lProductGroupCode = string.Empty;
        string lProduct = Conversions.ToString(SpreadsheetIOAPI.GetValue<StockDto>(Index, y => y.Code));
        // The product group is read only if the sheet has that column, so sheets without it rely
        // on the product code alone.
        if (RangeGroupStatusCache.GetData().PropertyExists<StockDto>(x => x.ProductGroupCode))
        {
            lProductGroupCode = Conversions.ToString(SpreadsheetIOAPI.GetValue<StockDto>(Index, x => x.ProductGroupCode));
        }

        // At least one of the two codes must be non-blank, and whitespace counts as blank.
        if (string.IsNullOrWhiteSpace(lProduct) && string.IsNullOrWhiteSpace(lProductGroupCode))
        {
            throw new ExceleratorException("Please enter a product or product group code before you attempt to browse on search categories");
        }

        var lStockSearchCategories = _stockAPI.GetStockSearchCategories(lProduct, lProductGroupCode);
        if (lStockSearchCategories == null)
        {
            throw new ExceleratorException("No categories found");
        }

        if (lStockSearchCategories.HasErrorsOrCancelledWarnings)
        {
            // Only the first error's description is shown, even if the result holds several
            // errors.
            throw new ExceleratorException(lStockSearchCategories.ErrorList[0].Description);
        }

        if (lStockSearchCategories.Categories.Count == 0)
        {
            throw new ExceleratorException("No categories found");
        }

        return lStockSearchCategories;
    }

    protected override void InternalCopyResults()
    {
        if (MethodToInvoke != null)
        {
            var stockList = (List<StockDto>)(object)ItemSource.SelectedData;
            this.MethodToInvoke(stockList);
        }
        else
        {
            base.InternalCopyResults();
        }
    }

}
