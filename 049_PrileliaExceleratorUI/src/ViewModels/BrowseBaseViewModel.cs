/*
 * Base class for browse view models. It sets startup defaults so the main display is visible and
 * the form is not hidden on first load. It also offers a helper that runs a task through the base
 * class's monitored async runner, putting the caller's caption on the status adorner first.
 */
using System;
using System.Threading.Tasks;
using System.Windows;
using System.Windows.Controls;
using C1.WPF.DataGrid;
using Prilelia.Excelerator.UI.Helpers;
using Prilelia.Wpf;
using Prilelia.Wpf.Async;
using System.Windows.Interop;
using Prilelia.Wpf.ViewModels;
using log4net;
using Prilelia.DTO.Base.Models;
using Window = System.Windows.Window;

namespace Prilelia.Excelerator.UI.ViewModels
{
    public abstract class BrowseBaseViewModel : ValidationWithAsyncViewModel
    {
        #region BrowseBaseViewModel Constructors

        /// <summary>
        /// Defaults suit a view that shows its form straight away; derived classes may change them
        /// after this runs.
        /// </summary>
        public BrowseBaseViewModel()
        {
            HideFormWhenFirstLoading = false;
            MainDisplayVisible = true;
        }


        #endregion BrowseBaseViewModel Constructors

        protected static readonly ILog log = LogManager.GetLogger("Logger");

        /// <summary>
        /// The runner's own argument is ignored and the captured dataArgs is passed instead. The
        /// caption is written inside the monitored call, just before the task starts. The cast
        /// needs AsyncAdornerStatusViewModel to be an AsyncStatusViewModel, or it throws
        /// InvalidCastException.
        /// </summary>
        protected Task RunAsyncTaskInThisView(Func<TaskServiceArgs, Task> tasktoRun, TaskServiceArgs dataArgs, string caption)
        {
            return RunMonitoredAsyncBeforeWindow(
                (_) =>
                    {
                        ((AsyncStatusViewModel)AsyncAdornerStatusViewModel).CommandLoadingText = caption;
                        return tasktoRun(dataArgs);
                    },
                    dataArgs);
        }

        public bool HideFormWhenFirstLoading { get; set; }

        #region MainDisplayVisible Property

        private bool _mainDisplayVisible;
        public bool MainDisplayVisible
        {
            get { return _mainDisplayVisible; }
            // Only derived classes can show or hide the main display.
            protected set { SetPropertyValue(value, ref _mainDisplayVisible); }
        }

        #endregion MainDisplayVisible Property

        #region IsFastEntry Property


        public bool IsFastEntry
        {
            get;
            set;
        }
        #endregion IsFastEntry Property
        public bool DontFilterIfOneFound;
    }
}
