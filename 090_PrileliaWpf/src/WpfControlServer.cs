using System;
using System.Collections.Generic;
using System.Windows;
using Prilelia.Wpf.ViewModels;

namespace Prilelia.Wpf
{
    /// <summary>
    /// Creates the WPF controls and forms that WinForms hosts ask for, with the Prilelia styles.
    /// </summary>
    public class WpfControlServer : IWpfControlServer
    {
        private static ResourceDictionary _prileliaStyles;

        /// <summary>
        /// The styles that the Prilelia forms name (FormBorderStyle, PrileliaOKButton, ...). The
        /// host (Excel) has no WPF Application, so the pack scheme is registered here first.
        /// </summary>
        public static ResourceDictionary PrileliaStyles
        {
            get
            {
                if (_prileliaStyles == null)
                {
                    var packScheme = System.IO.Packaging.PackUriHelper.UriSchemePack;
                    _prileliaStyles = new ResourceDictionary()
                    {
                        Source = new Uri(packScheme + "://application:,,,/Prilelia.Wpf;component/Themes/PrileliaStyles.xaml")
                    };
                }
                return _prileliaStyles;
            }
        }

        public List<ResourceDictionary> ResourceDictionaries { get; } = new List<ResourceDictionary>() { PrileliaStyles };

        public T GetControl<T>() where T : FrameworkElement, new()
        {
            var control = new T();
            foreach (var dictionary in ResourceDictionaries)
            {
                control.Resources.MergedDictionaries.Add(dictionary);
            }
            return control;
        }

        public T GetControl<TViewModel, T>(PrileliaBaseFormViewModel wm)
            where TViewModel : PrileliaBaseFormViewModel
            where T : PrileliaFormBase, new()
        {
            var form = GetControl<T>();
            form.ViewModel = (TViewModel)wm;
            return form;
        }
    }
}
