/*
 * Defines one page of a WPF wizard: titles, view, step, enter and leave hooks, command lists split
 * by side, the previous, next and cancel commands, and messages for its enter and leave tasks.
 */
using System;
using System.Collections.Generic;
using System.Threading.Tasks;
using System.Windows.Controls;
using Prilelia.DTO.Base.Models;

namespace Prilelia.Excelerator.UI.Wizard
{
    public interface IWizardPage
    {
        string Title { get; }
        string NavigationTitle { get; }
        UserControl View { get; }
        WizardStep CurrentStep { get; }

        void OnEnter();
        void OnLeave(bool isFinishing);
        /// <summary>
        /// Unlike OnEnter and OnLeave, these hooks are settable delegates returning a Task.
        /// </summary>
        Func<TaskServiceArgs, Task> OnEnterAsync { get; set; }
        Func<LeaveStepServiceArgs, Task> OnLeaveAsync { get; set; }

        List<WizardCommand> Commands { get; }
        List<WizardCommand> LeftCommands { get; }
        List<WizardCommand> RightCommands { get; }

        WizardCommand PreviousCommand { get; }
        NextWizardCommand NextCommand { get; }
        WizardCommand PageCancelCommand { get; }

        bool IsNextEnabled { get; }

        string LeaveTaskMessage { get; }
        string EnterTaskMessage { get; }
    }
}
