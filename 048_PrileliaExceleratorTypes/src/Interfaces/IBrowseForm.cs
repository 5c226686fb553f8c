/*
 * The form a browse shows: title, filter text, multi-selection setting, size overrides and a
 * selected index, plus calls to display data, an empty result or an error. Data arrives as one
 * typed ItemSource<T> (which also implements IItemSource), as a single IItemSource, or as a list
 * of them.
 */
using System.Collections.Generic;

namespace Prilelia.Excelerator.Types.Interfaces
{
    public interface IBrowseForm
    {
        string Title { get; set; }
        string FilterTextSearch { get; set; }

        void SetDataSource<T>(Browse.ItemSource<T> item);

        void SetDataSource(IItemSource item);

        void SetDataSource(List<IItemSource> items);

        bool IsMultiSelectionAllowed { get; set; }

        void Display();

        bool IsOK { get;  }

        int OverrideWidth { get; set;  }

        int OverrideHeight { get;  set; }

        int SelectedIndex { get; set; }

        void DisplayNoData();

        void DisplayError(string errorMessage, string title);

        void RefreshData<T>(IItemSource items);
    }
}
