/*
 * Reads module definitions from the config directory, using a file pattern supplied by the
 * subclass. Each matching file is deserialised as XML into an ExceleratorModuleDef, and files that
 * fail are skipped. The list is then merged with the user's saved module order and reordered to
 * match it. The result is cached by pattern, and plugin and plugin-group menu items are attached
 * to it. Later calls with the same pattern return that same cached list instance, so plugins are
 * attached only on the first load.
 */
using System.Collections.Generic;
using System.IO;
using System.ComponentModel;
using System.Windows.Forms;
using log4net;
using System;
using Prilelia.Excelerator.Types.Plugin;
using System.Linq;
using Prilelia.Plugin.Core;
using Prilelia.API.Types.Interfaces;
using System.Collections.ObjectModel;

namespace Prilelia.Excelerator.Shared
{
    /// <summary>
    /// Represents assembly definitions from shared DLL.
    /// </summary>
    public abstract class AssemblyDefinitionsDAOBase<TPlugin, TPluginGroup>: IAssemblyDefinitionsDAO where TPlugin: IExClientPlugin
                                                                                          where TPluginGroup : IExClientCustomGroup

    {
        protected readonly IKeyPaths KeyPaths;
        protected readonly IModuleOrderProvider ModuleOrderProvider;
        protected readonly IPluginsPath PluginsPath;
        /// <summary>
        /// Serves both as the wildcard search pattern for GetFiles and as the cache key.
        /// </summary>
        protected abstract string DefinitionFileFormat { get; }

        /// <summary>
        /// Keys each cached list by the pattern it was loaded with, giving one entry per pattern.
        /// </summary>
        private class DefinitionListCache : KeyedCollection<string, ModuleDefinitionList>
        {
            protected override string GetKeyForItem(ModuleDefinitionList item)
            {
                return item.DefinitionFileFormat;
            }
        }

        private DefinitionListCache _cache = new DefinitionListCache();

        /// <summary>
        /// Initializes a new instance of the <see cref="AssemblyDefinitionsDAOBase{TPlugin, TPluginGroup}"/> class.
        /// </summary>
        protected AssemblyDefinitionsDAOBase(IKeyPaths keyPaths,
            IModuleOrderProvider moduleOrderProvider, IPluginsPath pluginsPath)
        {
            KeyPaths = keyPaths ?? throw new ArgumentNullException(nameof(keyPaths));
            ModuleOrderProvider = moduleOrderProvider ?? throw new ArgumentNullException(nameof(moduleOrderProvider));
            PluginsPath = pluginsPath ?? throw new ArgumentNullException(nameof(pluginsPath));
        }

        /// <summary>
        /// Gets all definitions of excelerator modulesDefinitionDAO
        /// from assembly definition files.
        /// Result is merged with custom order info
        /// </summary>
        /// <value>All.</value>
        public ModuleDefinitionList GetData()
        {
            // Compares keys with null treated as an empty string and returns the cached instance
            // as it is.
            foreach (var item in _cache)
            {
                if ((item.DefinitionFileFormat ?? "") == (DefinitionFileFormat ?? ""))
                {
                    return item;
                }
            }

            Logger?.Debug("Loading Assemblies");

            Logger?.Debug("Loading Excelerator definitions from:" + this.KeyPaths.ConfigFilesDirectory());

            // The directory is resolved again on each uncached load, so a changed
            // ConfigFilesDirectory takes effect only for patterns not yet cached.
            DirectoryInfo d = new System.IO.DirectoryInfo(this.KeyPaths.ConfigFilesDirectory());

            // only need the FileInfos
            var files = d.GetFiles(DefinitionFileFormat);

            // One attempt to create all bootstrap objects.  The other case where we are creating the objects is for those required during the session
            var result = new ModuleDefinitionList();
            result.DefinitionFileFormat = DefinitionFileFormat;
            // GetFiles searches only the top directory. A null from LoadBootstrap means the file
            // failed to load, and that file is left out.
            foreach (var file in files)
            {
                Logger.Debug(file.FullName + " found");
                ExceleratorModuleDef module_def = LoadBootstrap(file.FullName, KeyPaths.ConfigFilesDirectory());
                if (module_def != null)
                {
                    result.Add(module_def);
                }
            }

            // Merge with custom module definitions order saved in user's profile
            ModuleOrderProvider.MergeList(result);

            // Order entries are matched to definitions by comparing an entry's Description with a
            // definition's Caption.
            var definitionsOrder = ModuleOrderProvider.GetModulesOrder();

            // Moves the definition that matches entry i to index i. For example, with result
            // [A,B,C] and order [C,A], step 0 gives [C,A,B] and step 1 leaves [C,A,B]. Definitions
            // with no order entry keep their relative order after the ordered ones.
            for (int i = 0; i <= definitionsOrder.Count - 1; i++)
            {
                ExceleratorModuleDef foo = null;
                foreach (ExceleratorModuleDef definition in result)
                {
                    if ((definition.Caption ?? "") == (definitionsOrder[i].Description ?? ""))
                    {
                        foo = definition;
                        break;
                    }
                }

                result.Remove(foo);
                result.Insert(i, foo);
            }

            // Cache it
            _cache.Add(result);

            LoadPluginMenuItems(result);
            return result;
        }



        /// <summary>
        /// Moves the items without a position to the end of the sequence, preserving the order.
        /// </summary>
        /// <param name="value">The value.</param>
        private void ResetOrder(ModuleDefinitionList value)
        {
            var itemsToMove = value.Where(item => item.Position == 0).ToList();
            if (value.Count == itemsToMove.Count)
            {
                return;
            }

            foreach (var item in itemsToMove)
            {
                value.Remove(item);
            }

            value.Sort((x, y) => x.Position.CompareTo(y.Position));
            value.AddRange(itemsToMove);
        }
        
        /// <summary>
        /// One static logger is shared by every instance and subclass.
        /// </summary>
        protected static readonly ILog Logger = LogManager.GetLogger("Logger");

        /// <summary>
        /// Returns the definition with Path resolved, or null if deserialisation fails. The failure
        /// is logged, and GetData skips that file.
        /// </summary>
        protected virtual ExceleratorModuleDef LoadBootstrap(string defPath, string sourceDir)
        {
            try
            {
                // Generate ExceleratorModule.
                ExceleratorModuleDef m = this.DeserializeExceleratorModule(defPath);



                Logger.Debug("Module " + defPath + " module definition is successfully loaded");
                // A relative AssemblyName is combined with the config directory, so "Mod.dll"
                // becomes a path under that directory. A rooted name leaves Path as it was
                // deserialised.
                if (!Path.IsPathRooted(m.AssemblyName))
                    m.Path = Path.Combine(sourceDir, m.AssemblyName);

                return m;
            }
            catch (Exception ex)
            {
                Logger.Error(string.Format("Error loading addindef {0}.  Error is {1}", defPath, ex.Message, ex));
            }

            return null;
        }



        /// <summary>
        /// Loads the file with the WCF XML serializer. Any exception reaches the catch in
        /// LoadBootstrap.
        /// </summary>
        protected virtual ExceleratorModuleDef DeserializeExceleratorModule(string defPath)
        {
            return ObjectXMLWCFSerializer<ExceleratorModuleDef>.Load(defPath);
        }

        /// <summary>
        /// Loads TPlugin and TPluginGroup plugins from the runnable plugin folder. Plugins that
        /// belong to no group are attached to existing module definitions, and each group becomes a
        /// new module definition. Any exception is logged and swallowed, which can leave result
        /// partly populated.
        /// </summary>
        protected virtual void LoadPluginMenuItems(ModuleDefinitionList result)
        {
            var plugindao = new PluginLoader<TPlugin>();
            try
            {
                var plugingroupdao = new PluginLoader<TPluginGroup>();

                var custmGroups = plugingroupdao.GetPluginsFromFolder(PluginsPath.GetRunnablePluginPath());
                var plugins = plugindao.GetPluginsFromFolder(PluginsPath.GetRunnablePluginPath());

                // A plugin counts as grouped when some group contains a plugin of the same full
                // type name. Plugin instances are not compared directly.
                var pluginsInGroups = custmGroups.SelectMany(x => x.Plugins).ToList();

                //Process plugins which are not part of any group
                foreach (var plgin in plugins.Where(plugin => !pluginsInGroups.Any(grpPlg => grpPlg.GetType().FullName == plugin.GetType().FullName)))
                {
                    // An ungrouped plugin needs at least one assembly type, and the first one must
                    // not be blank; otherwise it is logged and skipped.
                    if (plgin.AssemblyTypes == null || plgin.AssemblyTypes.Count == 0 || string.IsNullOrWhiteSpace(plgin.AssemblyTypes[0]))
                    {
                        Logger.Error(string.Format("Plugin with caption {0} does not have a group or an assembly type", plgin.Caption));
                        continue;
                    }

                    var found = false;
                    // Tries the plugin's assembly types in order and attaches the plugin to the
                    // first definition whose AssemblyType matches. For example, with types
                    // ["X","Y"] where only Y has a definition, the plugin goes under Y.
                    foreach (var assemblyType in plgin.AssemblyTypes)
                    {
                        var item = result.Find(x => (x.AssemblyType ?? "") == (assemblyType ?? ""));
                        if (item != null)
                        {
                            item.PluginMenuItems.Add(plgin);
                            found = true;
                            break;
                        }
                    }

                    if (!found)
                    {
                        Logger.Error(string.Format("No menu item found for assembly type {0} for plugin with caption {1}", plgin.AssemblyTypes[0], plgin.Caption));
                    }
                }

                //Process plugins which are part of groups

                //create module defs for each of the groups.
                if (custmGroups.Count() > 0)
                {
                    foreach (var group in custmGroups)
                    {
                        // Group definitions have an empty AssemblyType and hide the admin, fast
                        // entry, tools and validation options. They are appended after the reorder
                        // step, so the saved order never places them.
                        var exModDef = new ExceleratorModuleDef()
                        {
                            AssemblyType = "",
                            Caption = group.GroupCaption,
                            DontShowAdmin = true,
                            DontShowFastEntry = true,
                            DontShowTools = true,
                            DontShowValidation = true,
                            CustomImageList = new ImageList()
                        };
                        result.Add(exModDef);

                        //Add items to the newly created
                        foreach (var i in group.Plugins)
                        {
                            exModDef.PluginMenuItems.Add(i);
                        }
                    }

                }


            }
            catch (System.Exception ex)
            {
                Logger.Error("Error loading plugins ", ex);
            }
        }
    }
}
