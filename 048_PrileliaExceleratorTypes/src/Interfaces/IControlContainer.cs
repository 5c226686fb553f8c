/*
 * Hosts a Windows Forms UserControl through Show and Hide, with a settable caption. CloseSelected
 * is paired with a settable CloseSelectedHandler action.
 */
using System.Windows.Forms;

namespace Prilelia.Excelerator.Types.Interfaces
{
    public interface IControlContainer
    {
        delegate void CloseSelectedDelegate();
        System.Action CloseSelectedHandler { get; set; }
        void Show(UserControl control);
        void Hide();
        string Text { get; set;  }
        void CloseSelected();
    }
}
