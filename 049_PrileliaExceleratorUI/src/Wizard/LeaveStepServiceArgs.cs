using Prilelia.DTO.Base.Models;

namespace Prilelia.Excelerator.UI.Wizard
{
    /// <summary>
    /// Arguments of a page's leave work, telling it whether the wizard is finishing.
    /// </summary>
    public class LeaveStepServiceArgs : TaskServiceArgs
    {
        public LeaveStepServiceArgs(bool isFinishing)
        {
            IsFinishing = isFinishing;
        }

        public bool IsFinishing { get; }
    }
}
