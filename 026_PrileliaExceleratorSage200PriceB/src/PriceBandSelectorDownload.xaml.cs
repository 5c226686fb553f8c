/*
 * Hosts a WPF user control whose view model is whatever its DataContext holds. After construction
 * it queues an async call, at context-idle priority, that asks that view model to load its initial
 * data.
 */
using Prilelia.Excelerator.Interfaces;
using Prilelia.Excelerator.Sage200.PriceBands.ViewModels;
using System;
using System.Runtime;
using System.Threading.Tasks;
using System.Windows;
using System.Windows.Controls;

namespace Prilelia.Excelerator.Sage200.PriceBands
{
   /// <summary>
   /// Interaction logic for PriceBandSelectorDownload.xaml
   /// </summary>
   public partial class PriceBandSelectorDownload : UserControl
   {
      /// <summary>
      /// Gets the view model.
      /// </summary>
      /// <value>The view model.</value>
      public PriceBandDownloadSideBySideVM ViewModel
      {
         get { return (PriceBandDownloadSideBySideVM)DataContext; }
      }

      public PriceBandSelectorDownload()
      {
         InitializeComponent();

         // Deferring to ContextIdle lets code that assigns DataContext after the constructor run
         // first. If it is still unset, the null check skips loading, and ConfigureAwait(true)
         // resumes on the UI thread.
         Dispatcher.BeginInvoke(System.Windows.Threading.DispatcherPriority.ContextIdle,
            new Action(async () =>
            {
               if (ViewModel != null)
                  await ViewModel.LoadInitialData().ConfigureAwait(true);
            }));

      }
   }

}
