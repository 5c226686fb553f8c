using System;
using System.Threading.Tasks;
using System.Windows.Input;

namespace Prilelia.Excelerator.UI.Wizard
{
    /// <summary>
    /// A wizard page's button command. The wizard sets the page it navigates to and the action it
    /// runs.
    /// </summary>
    public class WizardCommand : ICommand
    {
        public IWizardPage NavigateTo { get; set; }

        public Action DefaultAction { get; set; }

        public event EventHandler CanExecuteChanged;

        public virtual bool CanExecute(object parameter) => true;

        public virtual void Execute(object parameter)
        {
            DefaultAction?.Invoke();
        }

        public void RaiseCanExecuteChanged()
        {
            CanExecuteChanged?.Invoke(this, EventArgs.Empty);
        }
    }

    /// <summary>
    /// The Next command, which on the last page finishes the wizard instead.
    /// </summary>
    public class NextWizardCommand : WizardCommand
    {
        public bool IsFinishMode { get; set; }

        public Func<Task> FinishAction { get; set; }

        public override void Execute(object parameter)
        {
            if (IsFinishMode)
            {
                FinishAction?.Invoke();
            }
            else
            {
                base.Execute(parameter);
            }
        }
    }
}
