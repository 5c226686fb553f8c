using Prilelia.Excelerator.Types.Interfaces;

namespace Prilelia.Excelerator.Sage200.Types.Browse
{
    /// <summary>
    /// The browse that picks a date into a cell.
    /// </summary>
    public interface IDateBrowse : IBrowse
    {
    }

    /// <summary>
    /// The browse that picks Yes or No into a cell.
    /// </summary>
    public interface IYesNoBrowse : IBrowse
    {
    }
}
