/*
 * Runs a multi-page wizard whose pages are wired together by Initialise. Each page's previous and
 * next commands get navigation targets from the page's position in the list, and the last page's
 * next command switches to finish mode. A navigation action runs the leaving page's exit work,
 * switches CurrentPage, then runs the new page's entry work. Any async part goes through
 * RunMonitoredAsyncTask, so the adorner shows its caption and progress. Changing CurrentPage flags
 * the matching breadcrumb step as current and clears the previously flagged one.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Threading.Tasks;
using Prilelia.Excelerator.UI.ViewModels;
using Prilelia.Wpf.Enums;

namespace Prilelia.Excelerator.UI.Wizard
{
    public class WizardViewModel : ValidationWithAsyncViewModel
    {
        private bool _showLogo;
        private IList<WizardStep> _steps;
        /// <summary>
        /// Page being shown; its CurrentStep decides which entry of _steps is flagged current.
        /// </summary>
        private IWizardPage _currentPage;
        /// <summary>
        /// Last step flagged current by RefreshCurrentStep, kept so its flag can be cleared when
        /// another step takes over.
        /// </summary>
        private WizardStep _currentStep;
        private double _wizardViewHeight = 600;
        /// <summary>
        /// Always true here, so InitialiseScreens always wires positional previous/next navigation.
        /// </summary>
        private readonly bool _setDefaultNavigation = true;
        private bool _showBreadCrumb = true;

        /// <summary>
        /// Runner for every async enter, leave and finish task, given the task, its arguments and a
        /// caption. It defaults to RunAsyncTaskInThisView and, being a public field, can be
        /// replaced.
        /// </summary>
        public Func<Func<DTO.Base.Models.TaskServiceArgs, Task>, DTO.Base.Models.TaskServiceArgs, string, Task> RunMonitoredAsyncTask;

        public WizardViewModel(IList<WizardStep> steps, string caption, bool showLogo = true)
        {
            Buttons = MessageBoxWindowButtons.Previous | MessageBoxWindowButtons.Next;
            NoButtonCaption = "Next >";
            YesButtonCaption = "< Previous";
            RunMonitoredAsyncTask = RunAsyncTaskInThisView;
            Caption = caption;
            ShowLogo = showLogo;
            // CurrentPage is still null at this point, so RefreshCurrentStep returns without
            // flagging a step.
            Steps = steps;
        }

        public bool ShowLogo
        {
            get { return _showLogo; }
            set { SetPropertyValue(value, ref _showLogo, nameof(ShowLogo)); }
        }

        public double WizardViewHeight
        {
            get { return _wizardViewHeight; }
            set { SetPropertyValue(value, ref _wizardViewHeight, nameof(WizardViewHeight)); }
        }

        public void AddError(string propertyName, string errorToAdd)
        {
            // A null or empty message leaves the list empty, so AdjustStatusList receives no
            // results for propertyName.
            List<System.Windows.Controls.ValidationResult> results = new();

            if (!string.IsNullOrEmpty(errorToAdd))
                results.Add(new System.Windows.Controls.ValidationResult(false, errorToAdd));

            AdjustStatusList(propertyName, results);
        }

        public IList<WizardStep> Steps
        {
            get => _steps;
            set
            {
                _steps = value;

                // Numbers steps from 1 and clears every current flag; with three steps the indices
                // become 1, 2, 3. A null list gives n = 0 and skips the loop.
                for (int i = 1, n = _steps?.Count ?? 0; i <= n; i++)
                {
                    WizardStep item = _steps[i-1];
                    item.Index = i;
                    item.IsCurrent = false;
                }

                RefreshCurrentStep();
            }
        }

        public bool ShowBreadCrumb
        {
            get { return _showBreadCrumb; }
            set { SetPropertyValue(value, ref _showBreadCrumb, nameof(ShowBreadCrumb)); }
        }
        /// <summary>
        /// False when there are no steps, even if the breadcrumb is enabled.
        /// </summary>
        public bool ShowSteps => Steps != null && ShowBreadCrumb;

        public IWizardPage CurrentPage
        {
            get => _currentPage;
            set
            {
                SetPropertyValue(value, ref _currentPage, nameof(CurrentPage));
                // Runs after the page is stored so the step lookup uses the new page's
                // CurrentStep.
                RefreshCurrentStep();
            }
        }

        private void RefreshCurrentStep()
        {
            if (Steps == null || CurrentPage == null)
                return;

            // Single throws unless exactly one step equals the page's CurrentStep, so every page
            // must point at one step in Steps.
            var stepToSelect = Steps.Single(wStep => wStep.Equals(CurrentPage.CurrentStep));
            // Flags only change when the step changes; moving between two pages that share step 2
            // leaves them alone.
            if (_currentStep==null || !stepToSelect.Equals(_currentStep))
            {
                if (_currentStep != null) 
                    _currentStep.IsCurrent = false;

                stepToSelect.IsCurrent = true;
                _currentStep = stepToSelect;
            }
        }

        private void InitialiseScreens(List<IWizardPage> pages)
        {
            /*Need to set up navigation between each page to perform leave async and enter async - But only
            for the _setDefaultNavigation==True. This is done off of the bind commands on each screen.
            Note that all the screens and bind commands to do basic next/previous NavigateTo operations on commands
            have been assigned rather suddenly by the for loop below. */
            CurrentPage = pages.First();

            // Wires every page in order; x is the page's position, used to pick its previous and
            // next targets.
            for (int x = 0, n = pages.Count-1; x <= n; x++)
            {
                var thisPage = pages[x];

                if (_setDefaultNavigation)
                    SetCommandsActions(x, thisPage, pages);

                // Any command with a navigation target, including the next and previous ones just
                // wired, gets an action that leaves thisPage, switches CurrentPage to the target
                // and enters it.
                foreach (WizardCommand command in thisPage.Commands)
                {
                    //Need fixedC because, for some reason, the command variable is out of scope. This screws up the
                    //the async code.
                    WizardCommand fixedC = command;
                    if (fixedC.NavigateTo != null)
                    {
                        _= fixedC;
                        fixedC.DefaultAction = new Action(async () =>
                        {
                            // Plain navigation passes false, so OnLeave is told the wizard is not
                            // finishing.
                            await RunPageOnLeave(thisPage, false).ConfigureAwait(true);
                            CurrentPage = fixedC.NavigateTo;
                            await RunPageOnEnter(CurrentPage).ConfigureAwait(true);
                        });
                    }
                }
            }
        }

        private async Task RunPageOnLeave(IWizardPage page, bool isFinish)
        {
            // The args object is created as LeaveStepServiceArgs carrying the next command's
            // finish mode, and RunAsyncTaskInThisView hands that same object to the task, so the
            // cast inside holds.
            if (page.OnLeaveAsync != null)
            {
                await RunMonitoredAsyncTask(args =>
                {
                    args.ProgressAction = ProgressEventHandler;
                    return page.OnLeaveAsync((LeaveStepServiceArgs)args);

                }, new LeaveStepServiceArgs(page.NextCommand.IsFinishMode), page.LeaveTaskMessage)
                    .ConfigureAwait(true);
            }
            // CurrentPage's synchronous OnLeave runs after the async part, and runs even when no
            // async handler is set.
            CurrentPage.OnLeave(isFinish);
        }
        private async Task RunPageOnEnter(IWizardPage page)
        {
            if (page.OnEnterAsync != null)
            {
                await RunMonitoredAsyncTask(args => { args.ProgressAction = ProgressEventHandler;
                    return page.OnEnterAsync(args); }, new DTO.Base.Models.TaskServiceArgs(), page.EnterTaskMessage).ConfigureAwait(true);
            }

            // Synchronous OnEnter runs only after any async entry work has completed.
            page.OnEnter();
        }

        private void SetCommandsActions(int x, IWizardPage thisPage, IList<IWizardPage> screens)
        {
            /*Note that all the screens and bind commands to do basic next/previous NavigateTo operations on commands
            have been assigned rather suddenly.*/

            if (x > 0)
                thisPage.PreviousCommand.NavigateTo = screens[x - 1];
            else
                thisPage.Commands.Remove(thisPage.PreviousCommand);

            // Reset here so that only the position check below can turn finish mode on.
            thisPage.NextCommand.IsFinishMode = false;
            // Finish sequence: leave the page with isFinish true, run OnFinishAsync under the
            // monitor if set, call OnFinished, mark the wizard finished, then close the window.
            thisPage.NextCommand.FinishAction = async () =>
            {
                await RunPageOnLeave(thisPage, true).ConfigureAwait(true);
                if (OnFinishAsync != null)
                {
                    await RunMonitoredAsyncTask(args => { args.ProgressAction = ProgressEventHandler;
                        return OnFinishAsync(args); }, new DTO.Base.Models.TaskServiceArgs(), FinishingTaskMessage).ConfigureAwait(true);
                }

                /*After everything else, call the overall virtual OnFinished to perform any last tasks specific to the
                 derived wizards */
                OnFinished();
                // Set again after OnFinished so an override that skips the base call still leaves
                // the wizard marked finished.
                WizardFinished = true;
                CloseWindow();
            };

            // With three pages, pages 0 and 1 navigate to 1 and 2, while page 2 has no target and
            // switches to finish mode.
            if (x < screens.Count - 1)
                thisPage.NextCommand.NavigateTo = screens[x + 1];
            else
                thisPage.NextCommand.IsFinishMode = true;

            // Cancel closes the window without running any leave or finish work.
            thisPage.PageCancelCommand.DefaultAction = CloseWindow;
        }

        public async void Initialise(List<IWizardPage> screens)
        {
            // Fails early because InitialiseScreens and the final enter call both read the first
            // page.
            if (screens == null || screens.Count == 0)
                throw new Exception("No pages specified for wizard initialisation");

            // Navigation is wired and the first page made current before any entry work runs.
            InitialiseScreens(screens);
            if (OnEnterAsync != null)
            {
                await RunMonitoredAsyncTask(args =>
                {
                    args.ProgressAction = ProgressEventHandler;
                    return OnEnterAsync(args);
                }, new DTO.Base.Models.TaskServiceArgs(), EnterTaskMessage).ConfigureAwait(true);
            }
            
            // Start order: wizard-level async entry, wizard OnEnter, then the first page's entry.
            OnEnter();
            await RunPageOnEnter(screens[0]);
        }

        void ProgressEventHandler(string message)
        {
            // Progress messages are dropped when no adorner view model is set.
            if (AsyncAdornerStatusViewModel != null)
                AsyncAdornerStatusViewModel.ProgressText = message;
        }

        // This is the default run monitored task for this view
        protected Task RunAsyncTaskInThisView(Func<DTO.Base.Models.TaskServiceArgs, Task> tasktoRun, DTO.Base.Models.TaskServiceArgs dataArgs, string caption)
        {
            // The inner lambda ignores the args supplied by RunMonitoredAsyncBeforeWindow and runs
            // the task with dataArgs, so the caller's object, with the ProgressAction it set,
            // reaches the task.
            return RunMonitoredAsyncBeforeWindow(args =>
                      {
                          // The caption becomes the adorner's loading text just before the task
                          // starts.
                          AsyncAdornerStatusViewModel.CommandLoadingText = caption;
                          return tasktoRun(dataArgs);
                      }, dataArgs);
        }

        protected virtual string EnterTaskMessage { get; } = "Loading";
        public Func<DTO.Base.Models.TaskServiceArgs, Task> OnEnterAsync { get; set; }
        protected virtual void OnEnter()
        {
        }

        protected virtual string FinishingTaskMessage { get; } = "Finishing";
        public Func<DTO.Base.Models.TaskServiceArgs, Task> OnFinishAsync { get; set; }
        protected virtual void OnFinished()
        {
            // The finish action also sets this after calling OnFinished.
            WizardFinished = true;
        }

        public bool WizardFinished
        {
            get;
            protected set;
        }
    }
}
