/*
 * Models an exception entry by name and description, with nested inner entries.
 */
using System.Collections.Generic;

namespace Prilelia.Wpf.Models
{
    public interface IExceptionLine
    {
        string Name { get; }
        string Description { get; }
        IList<IExceptionLine> InnerException { get; }
    }
}
