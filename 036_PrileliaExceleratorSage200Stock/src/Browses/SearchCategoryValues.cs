/*
 * Lists the values of one search category for the row's product. AddValues works out which
 * category to use from the current range: it builds the sibling "Category" property at the same
 * array index and uses the name found there when the sheet has that column and it is filled.
 * Otherwise it falls back to the category at that array position in the fetched list. _category is
 * kept for the caption.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Prilelia.DTO.Base;
using Prilelia.Excelerator.Sage200.Stock.Browses;
using Prilelia.Excelerator.Types;
using Prilelia.Excelerator.Types.Browse;
using Prilelia.Excelerator.Types.Exceptions;
using Prilelia.Excelerator.Types.MetaData;
using Prilelia.Sage200.Finance.Server.Types.Stock;
using Prilelia.Sage200.Finance.Types;
using Microsoft.VisualBasic.CompilerServices;


// ReSharper disable once CheckNamespace - We want this class to be in the Browses Namespace


namespace Prilelia.Excelerator.Sage200.Stock.Browses;

public class SearchCategoryValues : SearchCategoriesBase
{
    protected override string FirstColumnHeading { get; } = "Values";

    private ArrayPropNameBuilder _arrSCNameBuilder;
    private string _category = string.Empty;

    public SearchCategoryValues(IStockAPI stockAPI, IBrowseExceleratorBaseParams browseExceleratorBaseParams) : base(stockAPI, browseExceleratorBaseParams)
    {
    }

    protected override string BrowseCaption => "Search Category values for " + _category;

    protected override int SecondColumnWidth => 0;

    protected override void AddValues()
    {
        var currentPropName = new ArrayPropNameBuilder(CurrentRange.RangeName);
        var lvl = currentPropName.ArrayIndex;
        // Copies the array index, array property name and base type of the current range, so only
        // the property part changes to "Category".
        _arrSCNameBuilder = new ArrayPropNameBuilder { ArrayIndex = lvl, PropertyName = "Category", ArrayPropertyName = currentPropName.ArrayPropertyName, BaseType = currentPropName.BaseType };

        var searchCategories = GetSearchCategories();
        List<Prilelia.Sage200.Finance.Server.Types.Stock.CategoryValueDTO> categoryValues = null;

        if (RangeGroupStatusCache.GetData().PropertyExists(_arrSCNameBuilder.FullName)) //new naming convention
        {
            var tPropName = _arrSCNameBuilder.FullName;
            // GetValue takes the name by ref, so the possibly updated name is written back to the
            // builder.
            _category = Conversions.ToString(SpreadsheetIOAPI.GetValue(Index, ref tPropName));
            _arrSCNameBuilder.FullName = tPropName;
            if (!string.IsNullOrWhiteSpace(_category))
            {
                // Null names compare as empty strings. A name that is given but not found among
                // the categories is an error rather than a fallback to position.
                var lCategories = searchCategories.Categories.Where(x => (x.Name ?? "") == (_category ?? ""));
                if (lCategories.Count() == 0)
                {
                    throw new ExceleratorException(string.Format("Search Category {0} not found", _category));
                }

                categoryValues = lCategories.ElementAtOrDefault(0).CategoryValues;
            }
        }

        if (string.IsNullOrWhiteSpace(_category)) // it must be old style or there was no name
        {
            // The level is treated as 1-based. Example: with three categories, level 2 uses
            // Categories[1] and level 4 throws.
            if (lvl > searchCategories.Categories.Count)
            {
                throw new ExceleratorException(string.Format("No search category specified at level {0}", lvl));
            }

            _category = searchCategories.Categories[lvl - 1].Name;
            categoryValues = searchCategories.Categories[lvl - 1].CategoryValues;
        }

        ValueList.Clear();
        foreach (var lcv in from x in categoryValues
            let lcv = x.Value
            select lcv)
        {
            ValueList.Add(new CodeAndNameDTO { Code = lcv, Name = lcv });
        }
    }

    protected override void CopyResults(int lineIndex, CodeAndNameDTO resultSet)
    {
        base.CopyResults(lineIndex, resultSet);
    }
}
