/*
 * Switches a browse dialog between several BasicBrowseViewModel views, one per data source. The
 * DataTypeSelected command takes a radio button's Tag, or the string form of any other parameter,
 * finds the first view whose Caption equals it, and makes that view current. SetCurrentView passes
 * the chosen view the multi-selection setting, this window's close method and this view's
 * async-task runner. ItemSourceViews must therefore be filled, and IsMultiSelectionAllowed set,
 * before a view is chosen.
 */
using Prilelia.Wpf;
using Prilelia.Wpf.Async;
using System;
using System.Collections.Generic;
using System.Windows.Controls;
using System.Windows.Input;
using Prilelia.DTO.Base.Models;
using Microsoft.VisualBasic.CompilerServices;

namespace Prilelia.Excelerator.UI.ViewModels
{
    public class MultiDataSourceBrowseVM : BrowseBaseViewModel
    {
        private bool _isMultiSelectionAllowed;
        public IPrileliaCommand InitialiseViewModel;
        public List<BasicBrowseViewModel> ItemSourceViews = new List<BasicBrowseViewModel>();
        public ICommand DataTypeSelected { get; set; }

        public MultiDataSourceBrowseVM()
        {
            // InitialiseViewModel is given a command that does nothing.
            InitialiseViewModel = new RelayCommand(o => { });
            DataTypeSelected = new RelayCommand(o => { DataTypeChanged(o); });
        }

        public BasicBrowseViewModel CurrentViewModel { get; private set; }

        public bool IsMultiSelectionAllowed
        {
            get => _isMultiSelectionAllowed;
            set => SetPropertyValue(value, ref _isMultiSelectionAllowed);
        }

        /// <summary>
        /// The data-source selector is only needed when there are at least two views to choose
        /// from.
        /// </summary>
        public bool ShowItemSelection => ItemSourceViews != null && ItemSourceViews.Count > 1;

        private void DataTypeChanged(object sender)
        {
            if (sender is RadioButton f)
                DataTypeChanged(f.Tag?.ToString());
            else
                DataTypeChanged(sender?.ToString());
        }

        public void SetCurrentView(int index)
        {
            if (ItemSourceViews == null)
                throw new Exception("Must initialise the ItemSourceViews property");

            // An index past the end throws here; a negative index reaches the list indexer, which
            // throws ArgumentOutOfRangeException.
            if (index > ItemSourceViews.Count - 1)
                throw new Exception("Must initialise the ItemSourceViews property");

            CurrentViewModel = ItemSourceViews[index];
            // The multi-selection flag is copied when the view is chosen, so changing
            // IsMultiSelectionAllowed later does not reach the current view until it is chosen
            // again.
            CurrentViewModel.IsMultiSelectionAllowed = IsMultiSelectionAllowed;
            CurrentViewModel.CloseHandler = CloseWindow;
            CurrentViewModel.RunMonitoredAsyncTask = RunAsyncTaskInThisView;
        }


        /// <summary>
        /// Compares with Visual Basic object equality in binary, case-sensitive mode; if no Caption
        /// matches, the current view is left unchanged.
        /// </summary>
        private void DataTypeChanged(string tag)
        {
            for (var c = 0; c < ItemSourceViews.Count; c++)
                if (Conversions.ToBoolean(Operators.ConditionalCompareObjectEqual(tag, ItemSourceViews[c].Caption,
                        false)))
                {
                    SetCurrentView(c);
                    return;
                }
        }
    }
}
