using Prilelia.Wpf.Models;

namespace Prilelia.Excelerator.UI.Wizard
{
    /// <summary>
    /// One entry of the wizard's step list (its bread crumb); the wizard numbers the steps and
    /// marks the current one.
    /// </summary>
    public class WizardStep : BaseViewModel
    {
        private int _index;
        private bool _isCurrent;

        public int Index
        {
            get => _index;
            set => SetPropertyValue(value, ref _index);
        }

        public bool IsCurrent
        {
            get => _isCurrent;
            set => SetPropertyValue(value, ref _isCurrent);
        }
    }
}
