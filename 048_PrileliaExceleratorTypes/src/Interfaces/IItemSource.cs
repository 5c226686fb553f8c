using System.Collections;
using System.Collections.Generic;
using Prilelia.Excelerator.Types.Browse;

namespace Prilelia.Excelerator.Types.Interfaces
{
    /// <summary>
    /// FromTo moves records from SourceData to SelectedData; ToFrom moves them back. The browse
    /// controls name the same moves AddOne, CopyAllVisibleFromOtherToSelected and RemoveOne.
    /// </summary>
    public enum EnumCopies
    {
        FromTo,
        ToFrom,
        AddOne = FromTo,
        CopyAllVisibleFromOtherToSelected = FromTo,
        RemoveOne = ToFrom
    }

    /// <summary>
    /// Non-generic view of ItemSource&lt;T&gt;, so a form can take sources with different item
    /// types.
    /// </summary>
    public interface IItemSource
    {
        IList Items { get; set; }
        List<ColumnDetails> PropertiesToDisplay { get; set; }
        IList SourceData { get; set; }
        string Caption { get; set; }
        IList SelectedData { get; }

        bool IsOk { get; set; }
        bool RemoveOnSelected { get; set; }
        void OnExit(bool value);
        List<ColumnDetails> GetPropertiesToDisplay();
        void MoveAllRecords(EnumCopies copiesEnum);
        void RecordMovementHandler(List<object> values, EnumCopies copiesEnum);
    }
}
