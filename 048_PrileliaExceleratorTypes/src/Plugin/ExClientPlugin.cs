/*
 * Base for client plugins: a caption, an optional tooltip and icon, related assembly types, and
 * Run, which receives the available APIs.
 */
using System.Collections.Generic;
using System.Reflection;
using Prilelia.DTO.Base;
using Prilelia.Excelerator.Types.Interfaces;

namespace Prilelia.Excelerator.Types.Plugin
{
    public abstract class ExClientPlugin : IExClientPlugin
    {
        public abstract string Caption { get; }

        public virtual string Tooltip { get { return string.Empty; } }

        protected virtual string IconName { get; private set; } = "";

        public string GetIconPath()
        {
            // A blank icon name gives an empty path; otherwise the name is joined to the folder of
            // the assembly holding the concrete plugin type.
            return string.IsNullOrWhiteSpace(this.IconName) ? string.Empty : System.IO.Path.GetDirectoryName(GetType().Assembly.Location) + "\\" + IconName;
        }

        public abstract List<string> AssemblyTypes { get; }

        /// <param name="apis"></param>
        public abstract void Run(List<IExClientPluginApi> apis);
    }
}
