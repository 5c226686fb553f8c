/*
 * Declares creation of WPF elements by type, an overload that takes a form view model, and a list
 * of resource dictionaries.
 */
using System.Collections.Generic;
using System.Windows;

namespace Prilelia.Wpf
{
    public interface IWpfControlServer
    {
        T GetControl<T>() where T : FrameworkElement, new();
        T GetControl<TViewModel, T>(ViewModels.PrileliaBaseFormViewModel wm) where TViewModel : ViewModels.PrileliaBaseFormViewModel where T : PrileliaFormBase, new();
        List<ResourceDictionary> ResourceDictionaries { get; }
    }
}
