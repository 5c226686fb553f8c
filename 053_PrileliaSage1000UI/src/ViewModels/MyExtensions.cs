/*
 * Turns a service error message into a failed WPF ValidationResult carrying its description.
 */
using System.Windows.Controls;
using Prilelia.DTO.Base;


namespace Prilelia.Sage1000.UI.ViewModels
{
    public static class MyExtensions
    {
        public static ValidationResult CreateValidationResult(this ErrorMessageDTO errorMessageDto)
        {
            return new ValidationResult(false, errorMessageDto.Description);
        }
    }
}
