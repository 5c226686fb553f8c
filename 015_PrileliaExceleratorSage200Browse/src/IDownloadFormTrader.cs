/*
 * Browse form contract that adds an event carrying a checkbox's new checked state.
 */
using Prilelia.Excelerator.Types.Interfaces;

namespace Prilelia.Excelerator.Sage200.Browses
{
    public interface IDownloadFormTrader : IBrowseForm
    {
        event CheckboxValueChangedEventHandler CheckboxValueChanged;

        public delegate void CheckboxValueChangedEventHandler(bool @checked);
    }
}
