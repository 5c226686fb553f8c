/*
 * Lists the search category names available for the product or product group on the current row.
 * It relies on the lookup and validation in the shared base class. Each category name becomes both
 * the code and the name of a list entry, and the second column is hidden by its zero width.
 */
using System.Linq;
using Prilelia.DTO.Base;
using Prilelia.Excelerator.Sage200.Stock.Browses;
using Prilelia.Excelerator.Types.Browse;
using Prilelia.Sage200.Finance.Server.Types.Stock;
using Prilelia.Sage200.Finance.Types;

// ReSharper disable once CheckNamespace - We want this class to be in the Browses Namespace


namespace Prilelia.Excelerator.Sage200.Stock.Browses;

public class SearchCategories : SearchCategoriesBase
{
    protected override string BrowseCaption { get; } = "Search categories";

    protected override string FirstColumnHeading { get; } = "Category";

           
    public SearchCategories(IStockAPI stockAPI, IBrowseExceleratorBaseParams  browseExceleratorBaseParams) : base(stockAPI, browseExceleratorBaseParams)
    {

    }


    protected override void AddValues()
    {
        var searchCategories = GetSearchCategories();
        // The list is cleared only after GetSearchCategories succeeds, so if that call throws, the
        // previous entries stay.
        ValueList.Clear();
        foreach (var lc in from x in searchCategories.Categories
            let lc = x.Name
            select lc)
        {
            ValueList.Add(new CodeAndNameDTO { Code = lc, Name = lc });
        }
    }

    protected override void CopyResults(int lineIndex, CodeAndNameDTO resultSet)
    {
        base.CopyResults(lineIndex, resultSet);
    }

    protected override int SecondColumnWidth => 0;

}
