using System;
using Prilelia.Wpf.Models;

namespace Prilelia.Wpf.ViewModels
{
    /// <summary>
    /// Base of every form's view model: caption, help page, the form's size limits (bound by
    /// PrileliaFormBase) and the exception that a command of the form ran into.
    /// </summary>
    public class PrileliaBaseFormViewModel : BaseViewModel
    {
        private string _caption;
        private string _helpPage;
        private double _formHeight = double.NaN;
        private double _formWidth = double.NaN;
        private double _formMinHeight;
        private double _formMinWidth;
        private double _formMaxHeight = double.PositiveInfinity;
        private double _formMaxWidth = double.PositiveInfinity;
        private Exception _exception;
        private bool _exceptionThrown;

        public string Caption
        {
            get => _caption;
            set => SetPropertyValue(value, ref _caption);
        }

        public string HelpPage
        {
            get => _helpPage;
            set => SetPropertyValue(value, ref _helpPage);
        }

        /// <summary>
        /// NaN leaves the height to the content.
        /// </summary>
        public double FormHeight
        {
            get => _formHeight;
            set => SetPropertyValue(value, ref _formHeight);
        }

        public double FormWidth
        {
            get => _formWidth;
            set => SetPropertyValue(value, ref _formWidth);
        }

        public double FormMinHeight
        {
            get => _formMinHeight;
            set => SetPropertyValue(value, ref _formMinHeight);
        }

        public double FormMinWidth
        {
            get => _formMinWidth;
            set => SetPropertyValue(value, ref _formMinWidth);
        }

        public double FormMaxHeight
        {
            get => _formMaxHeight;
            set => SetPropertyValue(value, ref _formMaxHeight);
        }

        public double FormMaxWidth
        {
            get => _formMaxWidth;
            set => SetPropertyValue(value, ref _formMaxWidth);
        }

        public Exception Exception
        {
            get => _exception;
            private set => SetPropertyValue(value, ref _exception);
        }

        /// <summary>
        /// Turns true when a command reports an exception through ThrowException; the button form
        /// then shows it in an ExceptionDialog.
        /// </summary>
        public bool ExceptionThrown
        {
            get => _exceptionThrown;
            set => SetPropertyValue(value, ref _exceptionThrown);
        }

        /// <summary>
        /// Error handler for the form's asynchronous commands. The flag is cleared first so that a
        /// second failure is shown too.
        /// </summary>
        public void ThrowException(Exception exception)
        {
            ExceptionThrown = false;
            Exception = exception;
            ExceptionThrown = true;
        }
    }
}
