/*
 * Three placements, Left, Right and Hidden; Left is the zero default.
 */
namespace Prilelia.Excelerator.UI.Wizard
{
    public enum WizardButtonPosition
    {
        Left,
        Right,
        Hidden
    }
}
