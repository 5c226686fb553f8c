/*
 * Browse form whose detail area holds a new PriceBandDownloadBrowseOptions control, created each
 * time the base requests that content.
 */
using Prilelia.Excelerator.Sage200.PriceBands.ViewModels;
using Prilelia.Excelerator.UI.Forms;
using Prilelia.Excelerator.UI.Views;
using System.Windows;

namespace Prilelia.Excelerator.Sage200.PriceBands
{
    public class PriceBandDownloadForm : BrowseForm
    {
        protected override FrameworkElement CreateDetailAreaContent()
        {
            return new PriceBandDownloadBrowseOptions();
        }
    }
}
