/*
 * Resolves assemblies that the runtime cannot find on its own by hooking the application domain's
 * AssemblyResolve event from the constructor. A request is tried in order: two names are always
 * refused, then the Sage client install folder, then the customisation plugin subfolders for names
 * starting with "Prilelia", then a full name from AssemblyCache, and finally the install folder
 * again. The install folder is read once from the Sage MMS registry key, current user before local
 * machine, and cached in a field that later calls reuse. StopResolving detaches the handler.
 */
using System;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Reflection;
using Prilelia.API.Types.Interfaces;
using Prilelia.Sage200.Server.Utility;

using Microsoft.VisualBasic.CompilerServices;
using Microsoft.Win32;

namespace Prilelia.Sage200.Server.Core
{
    public class AssemblyResolver
    {
        #region Constructors

        /// <summary>
        /// The install path is read before the handler is attached, so when neither registry hive
        /// gives an existing folder, GetSageInstalledPath throws out of this constructor and no
        /// handler is ever registered.
        /// </summary>
        public AssemblyResolver()
        {
            UsePathToResolveAssembly();
            AppDomain.CurrentDomain.AssemblyResolve += ResolveAssembly;
        }    
        #endregion

        #region Properties
        /// <summary>
        /// Set by the caller after construction; while null, any "Prilelia" name that the install
        /// folder cannot satisfy resolves to null without reaching the AssemblyCache lookup.
        /// </summary>
        public IPluginsPath PluginsPath { get; set; }
        #endregion

        #region Fields
        /// <summary>
        /// True only when the install folder holds Sage.Accounting.Financials.dll; gates the first,
        /// install-folder branch of ResolveAssembly.
        /// </summary>
        private bool _usePathToResolveAssemblies;
        private string _sageIntalledPath;

        #endregion
        
        #region Methods
        private void UsePathToResolveAssembly()
        {
            InternalGetSageInstalledPath();
            if (string.IsNullOrWhiteSpace(_sageIntalledPath))
                return;
            // A folder that exists but lacks this marker file leaves the flag false, so the first
            // lookup branch is skipped for every request.
            _usePathToResolveAssemblies = File.Exists(Path.Combine(_sageIntalledPath, "Sage.Accounting.Financials.dll"));
        }

        private Assembly ResolveAssembly(object sender, ResolveEventArgs args)
        {
            try
            {
                // The handler detaches itself while it runs, so loads made inside it (for example
                // dependencies of LoadFrom) raise no nested call to this handler; the finally
                // block reattaches it.
                AppDomain.CurrentDomain.AssemblyResolve -= ResolveAssembly;
                var assemblyName = new AssemblyName(args.Name);
                
                // These two names are refused outright and never probed on disk.
                if (assemblyName.Name == "Prilelia.Licence.Online.Types.XmlSerializers"
                    || assemblyName.Name == "Prilelia.Excelerator.resources")
                    return null;
                
                // Matches by simple name only: a request for "X, Version=..., Culture=..." loads
                // the install folder's X.dll whatever its version.
                if (_usePathToResolveAssemblies && File.Exists(Path.Combine(_sageIntalledPath, assemblyName.Name + ".dll")))
                {
                    logger?.Debug($"Resolving {assemblyName.Name} using path? {_usePathToResolveAssemblies} path is: {_sageIntalledPath}");
                    return Assembly.LoadFrom(Path.Combine(_sageIntalledPath, assemblyName.Name + ".dll"));
                }
                // Only assemblies whose names start with "Prilelia" are searched for, one level
                // down in the customisation plugin subfolders. Files that fail to load are
                // skipped.
                if (assemblyName.Name.StartsWith("Prilelia"))
                {
                    if (PluginsPath == null)
                        return null;
                    if (Directory.Exists(PluginsPath.GetCustomisationPluginPath()))
                    {
                        foreach (var directory in Directory.GetDirectories(PluginsPath.GetCustomisationPluginPath()))
                        {
                            foreach (string file in Directory.GetFiles(directory, "*.dll"))
                            {
                                // Compares the file name without extension to the simple name,
                                // case-sensitively; the first subfolder holding a match wins.
                                if ((Path.GetFileNameWithoutExtension(file) ?? "") == (assemblyName.Name ?? ""))
                                {
                                    try
                                    {
                                        // A load failure is swallowed so the search moves on to
                                        // the next candidate file.
                                        return Assembly.LoadFile(file);
                                    }
                                    catch (Exception)
                                    {
                                    }
                                }
                            }
                        }
                    }
                }
               
                // Reached for non-"Prilelia" names and for "Prilelia" names not found in any
                // plugin subfolder.
                var assemblyFullName = AssemblyCache.GetFullAssemblyName(assemblyName.Name);
                // This fallback checks the install folder directly, without the Financials marker
                // flag used by the first branch.
                if (string.IsNullOrWhiteSpace(assemblyFullName))
                    if (File.Exists(Path.Combine(_sageIntalledPath, assemblyName.Name + ".dll")))
                        return Assembly.LoadFrom(Path.Combine(_sageIntalledPath, assemblyName.Name + ".dll"));
                    else
                        return null;
                return Assembly.Load(assemblyFullName);
            }
            catch(Exception ex)
            {
                // Any failure is logged and the method falls through to return null, which lets
                // the runtime raise its own load error.
                logger?.Error("Loading Assembly Error " + ex.Message,ex);
            }
            finally
            {
                // Runs on every exit path, including the early returns, so the handler is always
                // reattached after a resolve.
                AppDomain.CurrentDomain.AssemblyResolve += ResolveAssembly;
            }
            return null;
        }
        /// <summary>
        /// Detaches the handler; a resolve already running reattaches it in its finally block.
        /// </summary>
        public void StopResolving()
        {
            AppDomain.CurrentDomain.AssemblyResolve -= ResolveAssembly;
        }

        /// <summary>
        /// Queries the registry only while the cached path is blank; later calls reuse the field
        /// and only log it.
        /// </summary>
        private string InternalGetSageInstalledPath()
        {
            if (string.IsNullOrWhiteSpace(_sageIntalledPath))
            {
                _sageIntalledPath = GetSageInstalledPath();
            }

            LogDebugMessage("Using path " + _sageIntalledPath + " for Sage assemblies");
            return _sageIntalledPath;
        }
        
        
        private static void LogDebugMessage(string msg)
        {
            logger?.Debug(msg);
        }
        
        /// <summary>
        /// Tries the current user hive first and the local machine hive second, and throws when
        /// both yield nothing.
        /// </summary>
        public static string GetSageInstalledPath()
        {
            var folder = GetSageMMSRegistryValue(false);
            if(string.IsNullOrWhiteSpace(folder))
            {
                folder = GetSageMMSRegistryValue(true);
                if (string.IsNullOrWhiteSpace(folder))
                {
                    throw new Exception("Sage installation folder not found");
                }
            }

            // The test is on the trimmed value but the backslash is appended to the untrimmed one;
            // a value without a trailing backslash gets one appended.
            if(!folder.Trim().EndsWith(@"\"))
            {
                folder += @"\";
            }
            return folder;
        }
        /// <summary>
        /// Returns null when the key is absent, ClientInstallLocation is blank, the folder does not
        /// exist, or the existence check throws.
        /// </summary>
        private static string GetSageMMSRegistryValue(bool useLocalRegistry)
        {
            RegistryKey registryKey = null;
            var registryPath = string.Empty;
            if (useLocalRegistry)
            {
                registryKey = Registry.LocalMachine.OpenSubKey(@"SOFTWARE\Sage\MMS");
                registryPath = @"HKLM\SOFTWARE\Sage\MMS";
            }
            else
            {
                registryKey = Registry.CurrentUser.OpenSubKey(@"SOFTWARE\Sage\MMS");
                registryPath = @"HKCU\SOFTWARE\Sage\MMS";
            }
            LogDebugMessage("Finding Sage location in registry key " + registryPath);

            if (registryKey != null)
            {
                var folder = string.Empty;
                // A missing value defaults to an empty string and becomes null through the blank
                // check below.
                folder = Conversions.ToString(registryKey.GetValue("ClientInstallLocation", string.Empty));
                if(string.IsNullOrWhiteSpace(folder))
                {
                    LogDebugMessage("Sage location not found in " + registryPath);
                    return null;
                }
                try
                { 
                    if(Directory.Exists(folder))
                    {
                        return folder;
                    }
                    else
                        LogDebugMessage("Sage location " + folder + " not found (read from " + registryPath + ")");
                }
                catch(Exception)
                {
                    LogDebugMessage("Expection encountered checking if " + folder + " exists (read from " + registryPath + ")");
                }
            }

            return null;
        }
        private static readonly log4net.ILog logger = log4net.LogManager.GetLogger("Logger");
        #endregion

    }
}
