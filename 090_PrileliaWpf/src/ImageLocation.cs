/*
 * Lists five image placements: the four sides and Center.
 */
namespace Prilelia.Wpf
{
    public enum ImageLocation
    {
        Left,
        Top,
        Right,
        Bottom,
        Center
    }
}
