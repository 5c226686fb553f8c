/*
 * Empty class whose parameterless constructor does nothing.
 */
using System.Windows;
using System.Windows.Controls;
using Prilelia.Excelerator.UI.UserControls;
using Prilelia.Wpf;


namespace Prilelia.Excelerator.UI.Views
{
    class BrowseFormWithOptions
    {
        public BrowseFormWithOptions()
        {


        }
    }
}
