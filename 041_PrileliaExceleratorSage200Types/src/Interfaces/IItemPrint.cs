/*
 * Contract with a single parameterless operation that prints items.
 */
namespace Prilelia.Excelerator.Sage200.Types.Interfaces
{
    public interface IItemPrint
    {
        void PrintItems();
    }
}
