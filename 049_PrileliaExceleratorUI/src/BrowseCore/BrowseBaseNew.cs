/*
 * Runs a modal browse dialog that is driven by a view model. BrowseData gets a view model from
 * ViewModelFactory, lets the optional BeforeDisplay and AfterViewModelInitialise delegates stop
 * the run, copies this object's settings onto the view model, then shows the form from
 * BrowseFormFactory and reads the outcome back. On OK the chosen columns are kept in
 * CurrentVisibleFields, and the chosen rows are passed to the BeforePopulate handlers, which can
 * cancel before a BrowseDataResult is returned. Subclasses customise the flow by overriding the
 * factories, GetRequiredFields, PrimaryColumnValue and the multi-selection defaults.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;
using Prilelia.DTO.Base.Interfaces;
using Prilelia.DTO.Base.MetaData;
using Prilelia.DTO.Base.Models;
using Prilelia.Excelerator.Types.Browse;
using Prilelia.Excelerator.Types.Events;
using Prilelia.Excelerator.Types.Interfaces;
using Prilelia.Excelerator.Types.Plugin;
using Prilelia.Excelerator.UI.ViewModels;
using Prilelia.Excelerator.UI.Views;
using Prilelia.Wpf.Enums;

namespace Prilelia.Excelerator.UI.BrowseCore
{
    public abstract class BrowseBaseNew<TSettings> : BrowseServiceBase<TSettings>
        where TSettings : BrowseSettings, new()
    {
        public delegate void BeforePopulateEventHandler(ref DownloadArgument arg);
        public delegate void BeforeSelectedDataRetrievedEventHandler(ref DownloadArgument arg);

        /// <summary>
        /// Wires SetDefaultFields into the base delegate and sets a default HelpPage. BrowseData
        /// copies HelpPage onto the view model only when it is not blank, so a subclass can clear
        /// it to keep the view model's own value.
        /// </summary>
        protected BrowseBaseNew(INewBrowseParams newBrowseParams) : base(newBrowseParams)
        {
            SetDefaultFieldsFunc = SetDefaultFields;
            HelpPage = @"https://help.vendor.example/articles/#!sage-200-excelerator-online-help-publication/browse-download-sage-data";
        }

        public string Caption { get; set; }
        /// <summary>
        /// Holds the view model of the latest BrowseData run. It stays null until BrowseData is
        /// called and is replaced on every call.
        /// </summary>
        private BasicBrowseViewModel _viewModel;
        public string EnteredValue { get; set; }
        public bool DontFilterIfOneFound { get; set; }
        public bool IsFastEntry { get; set; }
        /// <summary>
        /// Columns that were visible when the last browse closed with OK, or null when the view
        /// model reported none. It is only assigned on OK, so a cancelled run leaves the previous
        /// value in place.
        /// </summary>
        protected List<string> CurrentVisibleFields;
        public bool UseMultiSelection { get; set; }

        public event BeforeSelectedDataRetrievedEventHandler BeforeSelectedDataRetrieved;
        public event BeforePopulateEventHandler BeforePopulate;

        /// <summary>
        /// Treats each row as an IList and uses its first element, so a row ["A1", "First"] gives
        /// "A1". A row that is not an IList fails the cast.
        /// </summary>
        protected virtual string PrimaryColumnValue(object dto) => ((IList)dto)[0].ToString();
        protected virtual bool DefaultMultiSelection => false;
        protected virtual bool RemoveOnSelected => true;

        /// <summary>
        /// Return a boolean from this delegate to determine if multi selection is allowed
        /// </summary>
        public Func<bool> UseMultiSelectionDelegate { get; set; }

        /// <summary>
        /// Result and NoDataFound are copied from the view model after the dialog closes, so they
        /// only carry meaning once BrowseData has run.
        /// </summary>
        public MessageBoxWindowResult Result { get; private set; }

        public Func<List<string>> OverrideGetRequiredFields { get; set; }

        public bool NoDataFound { get; private set; }

        public Func<BrowseBaseNew<TSettings>, bool> BeforeDisplay { get; set; }

        /// <summary>
        /// Called after the ViewModel instance has been created and initialised but before passing to the 
        /// browse form.  
        /// </summary>
        public Func<BrowseBaseNew<TSettings>, bool> AfterViewModelInitialise { get; set; }

        /// <summary>
        /// Basic Browse form view model.  Will be null if BrowseData has not been called.
        /// </summary>
        public BasicBrowseViewModel ViewModel
        {
            get { return _viewModel; }
        }

        /// <summary>
        /// Each call gets a fresh view model from ViewModelFactory. The result is null when a
        /// delegate stops the run, when the dialog is not closed with OK, or when BeforePopulate
        /// cancels.
        /// </summary>
        public BrowseDataResult BrowseData()
        {
            return BrowseData(ViewModelFactory());
        }

        protected BrowseDataResult BrowseData(BasicBrowseViewModel vm)
        {
            // BeforeDisplay runs before the new view model is stored, so ViewModel still returns
            // the previous run's instance, or null, at that point.
            if (!OnBeforeDisplay())
                return null;

            BeforeDisplayBrowse();

            // The view model must be stored before InitialiseViewModel, because the parameterless
            // overload reads _viewModel. AfterViewModelInitialise can then inspect ViewModel and
            // return false before any form is created.
            _viewModel = vm;

            InitialiseViewModel();

            if (!OnAfterViewModelInitialise())
                return null;

            var form = BrowseFormFactory();

            if (!string.IsNullOrWhiteSpace(HelpPage))
                _viewModel.HelpPage = HelpPage;

            // Ties the form to the owner window for ProductState before it is shown modally.
            ExceleratorUI.SetCurrentOwnerHwnd(form, this.ProductState);

            form.ShowDialog(_viewModel);

            // Read after ShowDialog returns, that is, once the user has closed the form.
            Result = this._viewModel.Result;
            NoDataFound = this._viewModel.NoDataFound;

            if (this._viewModel.Result == MessageBoxWindowResult.OK)
            {
                if (_viewModel.FullSelectedFields != null)
                {
                    CurrentVisibleFields = new List<string>(_viewModel.FullSelectedFields);
                }
                else
                {
                    CurrentVisibleFields = null;
                }

                // Cancel starts false, and BrowseData returns a result only while it is still
                // false after publisher subscribers and BeforePopulate handlers have run. ToList
                // puts the selected rows in a new list for the result.
                var downloadArgs = new DownloadArgument
                {
                    Parameters = _viewModel.FullSelectedData,
                    Cancel = false
                };

                OnBeforePopulate(downloadArgs);

                if (!downloadArgs.Cancel)
                    return new BrowseDataResult(_viewModel.FullSelectedData.ToList());

            }

            return null;
        }

        public string HelpPage { get; set; }

        /// <summary>
        /// A null delegate counts as approval; otherwise its return value decides.
        /// </summary>
        protected bool OnBeforeDisplay()
        {
            return (BeforeDisplay == null) || BeforeDisplay.Invoke(this);
        }

        protected bool OnAfterViewModelInitialise()
        {
            return (AfterViewModelInitialise == null) || AfterViewModelInitialise.Invoke(this);
        }

        protected virtual void BeforeDisplayBrowse()
        {
        }

        /// <summary>
        /// The private setter leaves this false unless a subclass overrides the property, so by
        /// default EnteredValue becomes the view model's initial filter.
        /// </summary>
        protected virtual bool DontFilterByEnteredValue { get; private set; }
    

        protected virtual void InitialiseViewModel()
        {
            InitialiseViewModel(_viewModel);
        }

        /// <summary>
        /// Also usable on a view model built elsewhere. Each call subscribes
        /// OnBeforeSelectedDataRetrieved again, so running it twice on one view model attaches the
        /// handler twice.
        /// </summary>
        public virtual void InitialiseViewModel(BasicBrowseViewModel browseViewModel)
        {
            if (!DontFilterByEnteredValue)
            {
                browseViewModel.InitialFilterValue = EnteredValue;
            }

            browseViewModel.DefaultMultiSelection = DefaultMultiSelection;
            browseViewModel.IsFastEntry = IsFastEntry;
            browseViewModel.RemoveOnSelected = RemoveOnSelected;
            browseViewModel.IsMultiSelectionAllowed = GetAllowMultiSelection();
            browseViewModel.GetPrimaryColumnValue = PrimaryColumnValue;
            browseViewModel.BeforeSelectedDataRetrieved += OnBeforeSelectedDataRetrieved;

            // OverrideGetRequiredFields wins over the virtual GetRequiredFields, which returns
            // null unless a subclass overrides it.
            if (OverrideGetRequiredFields != null)
            {
                browseViewModel.GetRequiredFields = OverrideGetRequiredFields;
            }
            else
            {
                browseViewModel.GetRequiredFields = GetRequiredFields;
            }

            browseViewModel.Caption = Caption;
        }

        /// <summary>
        /// Publishes to EventPublisher first and then to local subscribers. The ref parameter lets
        /// a local handler swap the argument, but the swap stays inside this method.
        /// </summary>
        protected void OnBeforeSelectedDataRetrieved(DownloadArgument downloadArgs)
        {
            EventPublisher?.Publish(new BeforeSelectedDataRetrievedEvent(downloadArgs));
            BeforeSelectedDataRetrieved?.Invoke(ref downloadArgs);
        }

        protected void OnBeforePopulate(DownloadArgument downloadArgs)
        {
            EventPublisher?.Publish(new BeforePopulateEvent(downloadArgs));
            BeforePopulate?.Invoke(ref downloadArgs);
        }

        /// <summary>
        /// With no delegate set, multi-selection is allowed. The view model's DefaultMultiSelection
        /// is set separately, from the DefaultMultiSelection property.
        /// </summary>
        protected virtual bool GetAllowMultiSelection()
        {
            return UseMultiSelectionDelegate == null || UseMultiSelectionDelegate.Invoke();
        }

        protected virtual List<string> GetRequiredFields() => null;

        protected virtual AdvBrowseForm BrowseFormFactory() => new AdvBrowseForm();
        /// <summary>
        /// Hands this service and its EventPublisher to the view model. Override to supply a
        /// specialised view model.
        /// </summary>
        protected virtual BasicBrowseViewModel ViewModelFactory() => new BasicBrowseViewModel(this, EventPublisher);
    }
}
