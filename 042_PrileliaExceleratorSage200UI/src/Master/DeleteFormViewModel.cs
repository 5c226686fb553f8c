/*
 * Revalidates the typed text on every change and passes the outcome to AdjustStatusList under the
 * DeleteText key.
 */
using System.Collections.Generic;
using System.Windows.Controls;
using Prilelia.Excelerator.UI.ViewModels;
using Prilelia.Wpf.Core;

namespace Prilelia.Excelerator.Sage200.UI.Master
{
    /// <summary>
    /// View model of the delete confirmation: valid only once exactly "DELETE" is typed.
    /// </summary>
    public class DeleteFormViewModel : ValidationWithAsyncViewModel
    {
        private string _deleteText;

        public string DeleteText
        {
            get => _deleteText;
            set
            {
                SetPropertyValue(value, ref _deleteText, nameof(DeleteText));
                var results = new List<ValidationResult>();
                // The match is exact and case-sensitive, so "delete", " DELETE" or null each add
                // the error. The list is still passed on, empty, once the text matches.
                if (value != "DELETE")
                {
                    results.Add(new MandatoryFieldValidationResult(false, "Enter DELETE"));
                }
                AdjustStatusList(nameof(DeleteText), results);
            }
        }
    }
}
