/*
 * Links nodes upward through Parent and downward through an observable RangeVM list.
 */
using System.Collections.ObjectModel;

namespace Prilelia.Excelerator.UI.ViewModels
{
    public interface IChildRanges
    {
        ObservableCollection<RangeVM> ChildRanges { get; }
        IChildRanges Parent { get; }
    }
}
