using System;
using System.Collections;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.ComponentModel;
using System.Linq;
using System.Windows.Controls;
using Prilelia.Wpf;
using Prilelia.Wpf.Enums;
using Prilelia.Wpf.ViewModels;
using WpfStatusListTest;

namespace Prilelia.Excelerator.UI.ViewModels
{
    /// <summary>
    /// Button form view model that keeps the validation errors of its properties in its status
    /// list. OK can run only while IsValid, and it runs ActionOnOk before the window closes.
    /// </summary>
    public class ValidationViewModel : PrileliaButtonFormViewModel, INotifyDataErrorInfo
    {
        private bool _isValid = true;
        private string _validationText;

        public ValidationViewModel()
        {
            OKCommand = new RelayCommand(button =>
            {
                ButtonClickHandler?.Invoke(button as Button);
                if (button is Button clicked)
                {
                    SetButtonResult(clicked);
                }
                else
                {
                    Result = MessageBoxWindowResult.OK;
                }
                ActionOnOk?.Invoke(this);
                CloseWindow?.Invoke();
            }, _ => IsValid);
        }

        /// <summary>
        /// Run by the OK command before the window closes.
        /// </summary>
        public Action<ValidationViewModel> ActionOnOk { get; set; }

        public bool IsValid
        {
            get => _isValid;
            set => SetPropertyValue(value, ref _isValid);
        }

        /// <summary>
        /// A prompt shown next to the input while it is not valid.
        /// </summary>
        public string ValidationText
        {
            get => _validationText;
            set => SetPropertyValue(value, ref _validationText);
        }

        /// <summary>
        /// The messages shown to the user: the errors of the properties, and any other entries.
        /// </summary>
        public ObservableCollection<StatusItemViewModel> StatusList { get; } = new ObservableCollection<StatusItemViewModel>();

        /// <summary>
        /// The failed results of each property.
        /// </summary>
        protected readonly Dictionary<string, List<ValidationResult>> _validationResults = new Dictionary<string, List<ValidationResult>>();

        public bool HasErrors => StatusList.Any(x => x.Status == StatusEnum.Invalid);

        /// <summary>
        /// Chooses OK without a button click (a double-click on a choice, say), when OK is allowed.
        /// </summary>
        public virtual void SelectOK()
        {
            if (OKCommand != null && OKCommand.CanExecute(null))
            {
                OKCommand.Execute(null);
            }
        }

        public event EventHandler<DataErrorsChangedEventArgs> ErrorsChanged;

        public IEnumerable GetErrors(string propertyName)
        {
            return StatusList.Where(x => x.PropertyName != null && x.PropertyName == propertyName).Select(x => x.Text).ToList();
        }

        /// <summary>
        /// Replaces the errors of one property with the failed results given; an empty list clears
        /// them. IsValid then follows whether any property still has errors.
        /// </summary>
        protected virtual void AdjustStatusList(string propertyName, IEnumerable<ValidationResult> results)
        {
            foreach (var old in StatusList.Where(x => x.PropertyName == propertyName).ToList())
            {
                StatusList.Remove(old);
            }
            var shown = (results ?? Enumerable.Empty<ValidationResult>()).Where(x => !x.IsValid || x.ErrorContent != null).ToList();
            foreach (var result in shown)
            {
                StatusList.Add(new StatusItemViewModel(result.ErrorContent?.ToString(), result.IsValid ? StatusEnum.Valid : StatusEnum.Invalid) { PropertyName = propertyName });
            }
            if (shown.Any(x => !x.IsValid))
            {
                _validationResults[propertyName] = shown.Where(x => !x.IsValid).ToList();
            }
            else
            {
                _validationResults.Remove(propertyName);
            }
            IsValid = !HasErrors;
            ErrorsChanged?.Invoke(this, new DataErrorsChangedEventArgs(propertyName));
            OKCommand?.RaiseCanExecuteChanged();
        }

        /// <summary>
        /// Stores the value, then validates it as mandatory under propertyName.
        /// </summary>
        protected void SetAndValidateMandatoryString(string value, ref string field, string message, string propertyName)
        {
            SetPropertyValue(value, ref field, propertyName);
            ValidateMandatoryString(value, propertyName, message);
        }

        protected void ClearFromStatusList(string propertyName)
        {
            AdjustStatusList(propertyName, null);
        }

        /// <summary>
        /// Removes every message, whatever property it belongs to.
        /// </summary>
        protected void ClearStatusList()
        {
            foreach (var propertyName in StatusList.Select(x => x.PropertyName).Distinct().ToList())
            {
                AdjustStatusList(propertyName, null);
            }
        }

        /// <summary>
        /// One failed result per server error, by its description; with no errors, one passed
        /// result carrying successMessage when one is given.
        /// </summary>
        protected List<ValidationResult> CreateValidationResultsFromErrorList(IEnumerable<DTO.Base.ErrorMessageDTO> errors, string successMessage = null)
        {
            var results = (errors ?? Enumerable.Empty<DTO.Base.ErrorMessageDTO>()).Select(x => new ValidationResult(false, x.Description)).ToList();
            if (results.Count == 0 && successMessage != null)
            {
                results.Add(new ValidationResult(true, successMessage));
            }
            return results;
        }

        /// <summary>
        /// A blank or whitespace value fails with the message given.
        /// </summary>
        protected void ValidateMandatoryString(string value, string propertyName, string message)
        {
            var results = new List<ValidationResult>();
            if (string.IsNullOrWhiteSpace(value))
            {
                results.Add(new MandatoryFieldValidationResult(false, message));
            }
            AdjustStatusList(propertyName, results);
        }
    }
}
