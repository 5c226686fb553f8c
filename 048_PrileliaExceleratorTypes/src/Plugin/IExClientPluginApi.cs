/*
 * PopulateSpreadsheet accepts an untyped list, so each DTO arrives as object.
 */
using System.Collections;

namespace Prilelia.Excelerator.Types.Plugin
{
    public interface IExClientPluginApi
    {
        void PopulateSpreadsheet(IList dtos);
    }
}
