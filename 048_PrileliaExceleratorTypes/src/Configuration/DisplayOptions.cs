/*
 * Places a pane: docked right, docked left, floating, or not shown. RightPanel is 0, so it is the
 * value of an unset field.
 */
namespace Prilelia.Excelerator.Types.Configuration
{
    public enum DisplayOptions
    {
        RightPanel,
        LeftPanel,
        FloatingForm,
        DoNotDisplay
    }
}
