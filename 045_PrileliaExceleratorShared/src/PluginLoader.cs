using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Reflection;
using log4net;

namespace Prilelia.Plugin.Core
{
    /// <summary>
    /// Finds the plugins of type T in the assemblies of a folder and its subfolders: every public
    /// class that implements T and can be created without arguments.
    /// </summary>
    public class PluginLoader<T>
    {
        private static readonly ILog Logger = LogManager.GetLogger("Logger");

        public IList<T> GetPluginsFromFolder(string folder)
        {
            var plugins = new List<T>();
            if (string.IsNullOrWhiteSpace(folder) || !Directory.Exists(folder))
            {
                return plugins;
            }
            foreach (var file in Directory.GetFiles(folder, "*.dll", SearchOption.AllDirectories))
            {
                try
                {
                    var types = Assembly.LoadFrom(file).GetExportedTypes()
                        .Where(t => typeof(T).IsAssignableFrom(t) && t.IsClass && !t.IsAbstract && t.GetConstructor(Type.EmptyTypes) != null);
                    plugins.AddRange(types.Select(t => (T)Activator.CreateInstance(t)));
                }
                catch (Exception ex)
                {
                    Logger.Error("Error loading plugins from " + file, ex);
                }
            }
            return plugins;
        }
    }
}
