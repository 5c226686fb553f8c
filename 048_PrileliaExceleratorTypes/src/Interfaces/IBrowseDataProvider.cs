/*
 * Supplies a browse's rows as an untyped IList, the same type ItemSource.Items takes.
 */
using System.Collections;

namespace Prilelia.Excelerator.Types.Interfaces
{
    public interface IBrowseDataProvider
    {
        IList GetData();
    }
}
