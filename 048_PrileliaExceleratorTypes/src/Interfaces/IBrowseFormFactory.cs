/*
 * Creates browse forms, so callers depend on IBrowseForm rather than on a concrete form class.
 */
namespace Prilelia.Excelerator.Types.Interfaces
{
    public interface IBrowseFormFactory
    {
        IBrowseForm CreateBrowseForm();
    }
}
