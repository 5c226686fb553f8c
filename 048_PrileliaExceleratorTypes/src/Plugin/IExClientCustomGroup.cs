/*
 * Pairs a caption string with a list of client plugins.
 */
using System.Collections.Generic;

namespace Prilelia.Excelerator.Types.Plugin
{
    public interface IExClientCustomGroup
    {
        string GroupCaption { get; }
        IList<IExClientPlugin> Plugins { get; }
    }
}
