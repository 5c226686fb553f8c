' Builds and caches the list of Excelerator module definitions that subclasses select by a
' file-name pattern. GetData reads every matching definition file from the configured directory
' and deserializes each through LoadBootstrap. It then lets the order provider merge and reorder
' the modules, and stores the list in a per-instance cache. After caching, LoadPluginMenuItems
' attaches discovered plugins, customisation startups and plugin groups to that same list object.
' Later calls therefore return the fully populated list without touching the disk again.
Imports System.Collections.ObjectModel
Imports Prilelia.Excelerator.Plugin.Types
Imports Prilelia.Logging
Imports Prilelia.Plugin.Core
Imports System.IO
Imports System.Windows.Forms

Namespace Prilelia.Excelerator.Shared
    ''' <summary>
    ''' The type parameters choose which plugin, group and customisation types the plugin loaders
    ''' search for; GetData requires Logger, KeyPaths, ModuleOrderProvider and PluginsPath to be set
    ''' beforehand.
    ''' </summary>
    Public MustInherit Class AssemblyDefinitionsDAOBase(Of TPlugin As IExClientPlugin, TPluginGroup As IExClientCustomGroup, TCustomisationPlugin As ICustomisationStartup)
        Implements IAssemblyDefinitionsDAO


        ''' <summary>
        ''' Keyed by each list's DefinitionFileFormat, so one cache could hold a list per pattern;
        ''' adding a second list with the same key would throw, which the early return in GetData
        ''' prevents.
        ''' </summary>
        Private Class DefinitionListCache
            Inherits KeyedCollection(Of String, ModuleDefinitionList)

            Protected Overrides Function GetKeyForItem(ByVal item As ModuleDefinitionList) As String
                Return item.DefinitionFileFormat
            End Function

        End Class

        Public Property Logger() As ILog Implements IAssemblyDefinitionsDAO.Logger
        Public Property KeyPaths() As IKeyPaths Implements IAssemblyDefinitionsDAO.KeyPaths
        Public Property ModuleOrderProvider() As IModuleOrderProvider Implements IAssemblyDefinitionsDAO.ModuleOrderProvider
        Public Property PluginsPath As Prilelia.API.Types.Interfaces.IPluginsPath Implements IAssemblyDefinitionsDAO.PluginsPath

        ''' <summary>
        ''' Instance field, so each DAO object keeps its own cache and a new instance reloads from
        ''' disk.
        ''' </summary>
        Private _cache As New DefinitionListCache

        ''' <summary>
        ''' Used both as the DirectoryInfo.GetFiles search pattern and as the cache key.
        ''' </summary>
        Protected MustOverride ReadOnly Property DefinitionFileFormat() As String

        Public Function GetData() As ModuleDefinitionList Implements IAssemblyDefinitionsDAO.GetData
            ' Cache hit returns the same list object built earlier, including any plugin items
            ' added to it after caching.
            For Each defList As ModuleDefinitionList In _cache
                If defList.DefinitionFileFormat = DefinitionFileFormat Then Return defList
            Next

            Logger.Info("Loading Assemblies")
            Logger.Info("Loading Excelerator definitions from:" & KeyPaths.ConfigFilesDirectory())
            Dim srcDirectoryInfo As New System.IO.DirectoryInfo(KeyPaths.ConfigFilesDirectory())
            ' GetFiles treats the format as a wildcard pattern over the top-level configuration
            ' directory only.
            Dim files As FileInfo() = srcDirectoryInfo.GetFiles(DefinitionFileFormat)
            Dim list As New ModuleDefinitionList()
            list.DefinitionFileFormat = DefinitionFileFormat
            For Each fiDef As FileInfo In files
                Logger.Info(fiDef.FullName & " found")
                ' A file that fails to load yields Nothing and is left out, so one bad definition
                ' does not stop the rest.
                Dim exModule As ExceleratorModuleDef = LoadBootstrap(fiDef.FullName, KeyPaths.ConfigFilesDirectory())
                If exModule IsNot Nothing Then list.Add(exModule)
            Next

            'First merge new modules with existing modules
            ModuleOrderProvider.MergeList(list)

            'Then, reorder list based on what is stored
            Dim modOrderList = ModuleOrderProvider.GetModulesOrder()
            ' Moves each module named in the stored order to index i, matching Caption against
            ' Description; e.g. order [B, A] over [A, B, C] gives [B, A, C] after i=0, and
            ' removing then inserting A at 1 keeps [B, A, C], with unlisted modules staying after
            ' the ordered ones.
            For i As Integer = 0 To modOrderList.Count - 1
                Dim exMod As ExceleratorModuleDef = Nothing

                For Each curExMod In list
                    If curExMod.Caption = modOrderList(i).Description Then
                        exMod = curExMod
                        Exit For
                    End If
                Next

                list.Remove(exMod)
                list.Insert(i, exMod)
            Next

            ' The list is cached before plugins are attached, but because the same object is
            ' mutated below, the cached entry still ends up holding them.
            _cache.Add(list)

            ' Group modules are appended here, after reordering, so they always follow the ordered
            ' definition modules.
            LoadPluginMenuItems(list)
            Return list
        End Function

        Private Sub ResetOrder(value As ModuleDefinitionList)
            Dim nullPosition = (From item In value Where item.Position = 0).ToList()
            If value.Count <> nullPosition.Count Then
                For Each item In nullPosition
                    value.Remove(item)
                Next

                value.Sort(Function(x, y) x.Position.CompareTo(y.Position))
                value.AddRange(nullPosition)
            End If
        End Sub

        ''' <summary>
        ''' Returns Nothing instead of throwing on any deserialization or path error, and logs the
        ''' failing file.
        ''' </summary>
        Protected Overridable Function LoadBootstrap(defPath As String, sourceDir As String) As ExceleratorModuleDef
            Try
                Dim exModule As ExceleratorModuleDef = DeserializeExceleratorModule(defPath)

                'Visual Studio reference sharing requires that the full path is stored in the file rather than the relative 'assembly code from the installation location is needed'
                'To avoid having to deal with this 'rooted vs non rooted' path difference, If an absolute path is stored in the def file ignore it.
                Logger.Info(String.Format("Module {0} module definition is successfully loaded", defPath))
                ' Only relative assembly names are resolved against the source directory, e.g.
                ' "Mod.dll" becomes that directory joined with "Mod.dll"; a rooted name leaves
                ' Path as it was read from the file.
                If Not IO.Path.IsPathRooted(exModule.AssemblyName) Then
                    exModule.Path = IO.Path.Combine(sourceDir, exModule.AssemblyName)
                End If
                Return exModule
            Catch ex As Exception
                Logger.Error(String.Format("Error loading addindef {0}.  Error is {1}", defPath, ex.Message, ex))
            End Try
            Return Nothing
        End Function

        ''' <summary>
        ''' Overridable so subclasses can swap the WCF XML deserialization for another loader.
        ''' </summary>
        Protected Overridable Function DeserializeExceleratorModule(defPath As String) As ExceleratorModuleDef
            Return ObjectXMLWCFSerializer(Of ExceleratorModuleDef).Load(defPath)
        End Function

        ''' <summary>
        ''' Plugins and group plugins are both loaded from the runnable plugin path, and
        ''' customisation startups from a separate path. Any exception is logged, and whatever was
        ''' already added to the list stays in it.
        ''' </summary>
        Protected Overridable Sub LoadPluginMenuItems(result As ModuleDefinitionList)
            Dim pluginLoader As PluginLoader(Of TPlugin) = New PluginLoader(Of TPlugin)
            Try
                Dim groupPluginLoader As PluginLoader(Of TPluginGroup) = New PluginLoader(Of TPluginGroup)()
                Dim originalCustomGroupFolders As System.Collections.Generic.IEnumerable(Of IExClientCustomGroup) = groupPluginLoader.GetPluginsFromFolder(Me.PluginsPath.GetRunnablePluginPath)
                Dim plugins = pluginLoader.GetPluginsFromFolder(Me.PluginsPath.GetRunnablePluginPath)
                ' Flattens every group's plugins so that plugins already shown under a group are
                ' not also attached to a definition module.
                Dim groupedPlugins = (From x In originalCustomGroupFolders.SelectMany(Function(x) x.Plugins) Select x).ToList
                ' Matching is by full type name rather than by reference, because the loaders
                ' create separate instances of the same plugin type.
                Dim ungroupedPlugins = From plgin In plugins
                                       Where Not groupedPlugins.Any(Function(grpPlg) grpPlg.GetType.FullName = plgin.GetType.FullName)

                For Each plg In ungroupedPlugins
                    ' Only the first assembly type is checked for blankness; a plugin without
                    ' usable types is logged and skipped.
                    If plg.AssemblyTypes Is Nothing OrElse plg.AssemblyTypes.Count() = 0 OrElse String.IsNullOrWhiteSpace(plg.AssemblyTypes(0)) Then
                        Logger.Error(String.Format("Plugin with caption {0} does not have a group or an assembly type", plg.Caption))
                        Continue For
                    End If

                    Dim foundMenu As Boolean = False
                    ' The plugin is attached only to the first module whose AssemblyType matches,
                    ' trying the plugin's types in their listed order.
                    For Each sAssemblyType As String In plg.AssemblyTypes
                        Dim matchingModule = result.Find(Function(x) x.AssemblyType = sAssemblyType)
                        If matchingModule IsNot Nothing Then
                            matchingModule.PluginMenuItems.Add(plg)
                            foundMenu = True
                            Exit For
                        End If
                    Next
                    If Not foundMenu Then Logger.Error(String.Format("No menu item found for assembly type {0} for plugin with caption {1}", plg.AssemblyTypes(0), plg.Caption))
                Next

                'Load all Customisation Startup - i.e., User Extension 
                Dim customisationPlugins As IList(Of TCustomisationPlugin) = (New PluginLoader(Of TCustomisationPlugin)).GetPluginsFromFolder(Me.PluginsPath.GetCustomisationPluginPath)
                ' Same matching as for menu plugins, but an unmatched customisation plugin is
                ' dropped silently with no error logged.
                For Each customPlugin In customisationPlugins
                    If customPlugin.AssemblyTypes Is Nothing OrElse customPlugin.AssemblyTypes.Count = 0 OrElse String.IsNullOrWhiteSpace(customPlugin.AssemblyTypes(0)) Then
                        Logger.Error("Plugin does not have a group or an assembly type")
                        Continue For
                    End If

                    For Each sAssemblyType As String In customPlugin.AssemblyTypes
                        Dim matchingModule = result.Find(Function(x) x.AssemblyType = sAssemblyType)
                        If matchingModule IsNot Nothing Then
                            matchingModule.CustomisationItems.Add(customPlugin)
                            Exit For
                        End If
                    Next
                Next

                'Loop through groups created in Current folder and add their menu items 
                If originalCustomGroupFolders.Count() > 0 Then
                    ' Each plugin group becomes a synthetic module with an empty AssemblyType and
                    ' its admin, fast-entry, tools and validation options hidden. It carries the
                    ' group's plugins directly as its menu items.
                    For Each grpFolder In originalCustomGroupFolders
                        Dim groupModule As ExceleratorModuleDef = New ExceleratorModuleDef
                        groupModule.AssemblyType = ""
                        groupModule.Caption = grpFolder.GroupCaption
                        groupModule.DontShowAdmin = True
                        groupModule.DontShowFastEntry = True
                        groupModule.DontShowTools = True
                        groupModule.DontShowValidation = True
                        groupModule.CustomImageList = New ImageList()
                        result.Add(groupModule)
                        For Each plgn In grpFolder.Plugins
                            groupModule.PluginMenuItems.Add(plgn)
                        Next
                    Next
                End If

            Catch ex As Exception
                Logger.Error("Error loading plugins ", ex)
            End Try
        End Sub
    End Class
End Namespace
