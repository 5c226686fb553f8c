/*
 * Holds one error description together with the range it refers to, both bindable with change
 * notification.
 */
using System;
using Prilelia.DTO.Base;
using Prilelia.Wpf.Models;

namespace Prilelia.Excelerator.UI.ViewModels
{
    public class RangeErrorViewModel : BaseViewModel
    {

        /// <summary>
        /// The constructor writes the backing fields directly, so no notification is raised for the
        /// initial values.
        /// </summary>
        public RangeErrorViewModel(string errorDescription, string range)
        {
            _errorDescription = errorDescription;
            _range = range;
        }

        private string _errorDescription;

        public string ErrorDescription
        {
            get => _errorDescription;
            set => SetPropertyValue(value, ref _errorDescription);
        }

        private string _range;
        public string Range
        {
            get => _range;
            set => SetPropertyValue(value, ref _range);
        }

    }


}
