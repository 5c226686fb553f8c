/*
 * Creates a new BrowseForm on each call and returns it as IBrowseForm.
 */
using Prilelia.Excelerator.Types.Interfaces;

namespace Prilelia.Excelerator.UI.BrowseCore
{
    public class BrowseFormFactory : IBrowseFormFactory
    {
        public IBrowseForm CreateBrowseForm()
        {
            return new BrowseForm();
        }
    }
}
