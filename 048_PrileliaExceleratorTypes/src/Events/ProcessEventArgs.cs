using Prilelia.Excelerator.Types.Plugin;

namespace Prilelia.Excelerator.Types.Events
{
    /// <summary>
    /// Carries no data. Handlers only learn that the metadata state changed.
    /// </summary>
    public class MetaDataStateChangeEvent : IClientEvent
    {
        public MetaDataStateChangeEvent()
        {
        }
    }


    /// <summary>
    /// Occurs automatically after events on the spreadsheet that change its state
    /// e.g. Worksheet activation, Mouse click etc. Can be added for specific events too
    /// to prevent over-operations occurring. Relatively slow event and can also be added
    /// as a method to single plugin to only respond to certain types of plugin
    /// </summary>
    public class SpreadsheetStateChangedEvent : ISpreadsheetEvent
    {
        public SpreadsheetStateChangedEvent()
        {
        }
    }

    /// <summary>
    /// Occurs automatically after the selection on the spreadsheet changes
    /// and carries the number of rows and columns selected
    /// </summary>
    public class SpreadsheetSelectionChangedEvent : ISpreadsheetEvent
    {
        /// <summary>
        /// Neither count is checked, so handlers should not assume they are positive.
        /// </summary>
        public readonly int RowsSelected;
        public readonly int ColumnsSelected;

        public SpreadsheetSelectionChangedEvent(int rowsSelected, int columnsSelected)
        {
            RowsSelected = rowsSelected;
            ColumnsSelected = columnsSelected;
        }
    }

    /// <summary>
    /// Occurs automatically after events on the spreadsheet that change its state
    /// between editing and not editing - usually after a cell is clicked or updated
    /// </summary>
    public class SpreadsheetEditStateChangedEvent : ISpreadsheetEvent
    {
        public readonly bool IsEditing;

        public SpreadsheetEditStateChangedEvent(bool isEditing)
        {
            IsEditing = isEditing;
        }
    }
}
