/*
 * Base for a custom group of client plugins shown under one caption.
 */
using System.Collections.Generic;
using Prilelia.Excelerator.Types.Interfaces;

namespace Prilelia.Excelerator.Types.Plugin
{
    public abstract class ExClientPluginGroupBase : IExClientCustomGroup
    {
        public abstract string GroupCaption { get; }

        public abstract IList<IExClientPlugin> Plugins { get; }
    }
}
