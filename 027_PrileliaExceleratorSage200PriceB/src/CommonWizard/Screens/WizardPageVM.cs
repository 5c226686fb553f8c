/*
 * Base for the download wizard pages. Each page carries its step and title, builds its view lazily
 * through CreateView, and exposes the Previous, Next and Cancel commands as one list and also
 * split into left and right groups. The enter and leave hooks do nothing by default, and
 * subclasses override them.
 */
using System;
using System.Collections.Generic;
using System.Threading.Tasks;
using System.Windows.Controls;
using Prilelia.DTO.Base.Models;
using Prilelia.Excelerator.UI.Wizard;
using Prilelia.Wpf.Models;

namespace Prilelia.Excelerator.Sage200.PriceBands.UI.CommonWizard.Screens
{
    /// <summary>
    /// A page of the price band download wizards: its step, its view (made once, on first use) and
    /// the Previous, Next and Cancel commands that the wizard wires up.
    /// </summary>
    public abstract class WizardPageVM : BaseViewModel, IWizardPage
    {
        private UserControl _view;

        protected WizardPageVM(WizardViewModel wizardViewModel, WizardStep step, string title)
        {
            // A null wizard fails here, at page construction.
            WizardViewModel = wizardViewModel ?? throw new ArgumentNullException(nameof(wizardViewModel));
            CurrentStep = step;
            Title = title;
            // The command properties are initialised before the constructor body runs, so this
            // list holds the real command instances and not nulls.
            Commands = new List<WizardCommand> { PreviousCommand, NextCommand, PageCancelCommand };
        }

        protected WizardViewModel WizardViewModel { get; }

        public string Title { get; }
        public string NavigationTitle => Title;
        public WizardStep CurrentStep { get; }
        /// <summary>
        /// The view is created on first read and then reused, so the set-up in CreateView happens
        /// once per page.
        /// </summary>
        public UserControl View => _view ?? (_view = CreateView());

        protected abstract UserControl CreateView();

        public virtual void OnEnter()
        {
        }

        public virtual void OnLeave(bool isFinishing)
        {
        }

        public Func<TaskServiceArgs, Task> OnEnterAsync { get; set; }
        public Func<LeaveStepServiceArgs, Task> OnLeaveAsync { get; set; }

        public List<WizardCommand> Commands { get; }
        /// <summary>
        /// A new list is built on each read, but it holds the same command instances as Commands.
        /// </summary>
        public List<WizardCommand> LeftCommands => new List<WizardCommand> { PageCancelCommand };
        public List<WizardCommand> RightCommands => new List<WizardCommand> { PreviousCommand, NextCommand };

        public WizardCommand PreviousCommand { get; } = new WizardCommand();
        public NextWizardCommand NextCommand { get; } = new NextWizardCommand();
        public WizardCommand PageCancelCommand { get; } = new WizardCommand();

        /// <summary>
        /// True by default; pages override it to make Next depend on their own state.
        /// </summary>
        public virtual bool IsNextEnabled => true;

        public string LeaveTaskMessage => "Saving";
        public string EnterTaskMessage => "Loading";
    }
}
