/*
 * Describes a runnable plugin: display text, an icon path, assembly type names, and Run taking API
 * objects.
 */
using System;
using System.Collections.Generic;

namespace Prilelia.Excelerator.Types.Plugin
{
    public interface IExClientPlugin
    {
        string Caption { get; }
        string Tooltip { get; }
        string GetIconPath();
        List<String> AssemblyTypes { get; }
        void Run(List<IExClientPluginApi> apis);
    }
}
