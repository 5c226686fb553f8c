/*
 * Empty class that holds no state, and whose parameterless constructor does nothing.
 */
using System.Windows;
using System.Windows.Controls;
using System.Windows.Controls.Primitives;
using Prilelia.Wpf;
using Prilelia.Wpf.Core;
using Prilelia.Wpf.Enums;
using Prilelia.Wpf.ViewModels;

namespace Prilelia.Excelerator.UI.Views
{
    class MessageAndOptionList
    {
        public MessageAndOptionList()
        {

        }
    }
}
