using System.Globalization;
using System.Windows.Controls;

class RequiredFieldValidationRule : ValidationRule
{
    public RequiredFieldValidationRule()
    {
    }
    public override ValidationResult Validate(object value, CultureInfo cultureInfo)
    {
        // Any value whose string form is non-empty passes, so whitespace alone counts as filled
        // in; a null value fails validation.
        if (value != null && value.ToString().Length > 0)
        {
            return (new ValidationResult(true, null));
        }

        return (new ValidationResult(false, "Required Field Validation"));
    }
}
