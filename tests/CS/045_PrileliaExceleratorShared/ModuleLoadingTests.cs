/*
 * Writes module definition files into a temporary folder of its own for each test. It reads them
 * back with a definitions DAO limited to "Tests.*" files, and creates modules with an
 * AssemblyLoader. The loader runs in a lifetime scope of the shared SheetFixture container, and
 * that scope adds the paths, a global event handler and a collector of shown errors. The tests
 * check three things: definitions come in the user's saved order, and a broken file is skipped; a
 * module is created once and kept; a failing factory is shown once and left uncreated. A
 * customisation in the plug-in folder is initialised with its module. Dispose removes the folder.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using Autofac;
using Autofac.Events;
using log4net;
using Prilelia.API.Common;
using Prilelia.API.Types.Interfaces;
using Prilelia.Excelerator;
using Prilelia.Excelerator.Plugin.Types;
using Prilelia.Excelerator.Shared;
using Prilelia.Excelerator.Types.Events;
using Prilelia.Tests.Excelerator;
using Prilelia.Tests.ExceleratorCore;
using Xunit;

namespace Prilelia.Tests.ExceleratorShared
{
    // Finding the modules in their definition files and creating one through the factory that
    // its file names, as the add-in does when a module's button is first pressed.
    [Collection(SheetFixture.Collection)]
    public class ModuleLoadingTests : IDisposable
    {
        /// <summary>
        /// A new GUID for each test instance keeps the tests' definition files apart.
        /// </summary>
        private readonly string _folder = Path.Combine(Path.GetTempPath(), "ModuleLoadingTests" + Guid.NewGuid().ToString("N"));
        private readonly SavedOrder _savedOrder = new SavedOrder();
        private readonly SheetFixture _fixture = new SheetFixture();
        /// <summary>
        /// Filled by ShownErrors from the scope's event publisher, so a test can count the errors
        /// shown to the user.
        /// </summary>
        private readonly List<AppExceptionEvent> _shown = new List<AppExceptionEvent>();

        public ModuleLoadingTests()
        {
            Directory.CreateDirectory(_folder);
        }

        private class DefinitionsDAO : AssemblyDefinitionsDAOBase<IExClientPlugin, IExClientCustomGroup, ICustomisationStartup>
        {
            /// <summary>
            /// Only files matching this pattern are read, which keeps any other definitions out of
            /// the folder's results.
            /// </summary>
            protected override string DefinitionFileFormat => "Tests.*.AddinDef.xml";
        }

        /// <summary>
        /// Both plug-in folders are subfolders of the one temporary folder, and configuration files
        /// are read from the folder itself.
        /// </summary>
        private class Paths : IKeyPaths, IPluginsPath
        {
            public string Folder;
            public string ConfigFilesDirectory() => Folder;
            public string GetRunnablePluginPath() => Path.Combine(Folder, "Runnable");
            public string GetCustomisationPluginPath() => Path.Combine(Folder, "Customisations");
        }

        // The user's saved order of the modules, by caption.
        private class SavedOrder : IModuleOrderProvider
        {
            public List<string> Captions = new List<string>();
            public void MergeList(ModuleDefinitionList moduleDefinitionList) { }
            /// <summary>
            /// A module's order is its position in Captions. Modules whose captions are missing
            /// from the list are not given an order here.
            /// </summary>
            public IList<ModuleOrderDTO> GetModulesOrder() => Captions.Select((c, i) => new ModuleOrderDTO { Description = c, Order = i }).ToList();
            public void Save(List<ModuleOrderDTO> moduleOrders) { }
        }

        private class ShownErrors : IHandleEvent<AppExceptionEvent>
        {
            public List<AppExceptionEvent> Shown;
            public void Handle(AppExceptionEvent @event) => Shown.Add(@event);
        }

        /// <summary>
        /// Both the assembly name and path point to the test assembly that holds OrderFactory, so
        /// any factory type in it can be named. The context menu name is the caption plus "Browse",
        /// which a created module reports as BrowseComponentName.
        /// </summary>
        private void WriteDefinition(string caption, string assemblyType)
        {
            var definition = new ExceleratorModuleDef
            {
                Caption = caption,
                AssemblyName = typeof(OrderFactory).Assembly.Location,
                Path = typeof(OrderFactory).Assembly.Location,
                AssemblyType = assemblyType
            };
            definition.ContextMenu.ComponentName = caption + "Browse";
            ObjectXMLWCFSerializer<ExceleratorModuleDef>.Save(definition, Path.Combine(_folder, "Tests." + caption + ".AddinDef.xml"));
        }

        private (DefinitionsDAO DAO, AssemblyLoader Loader) Loader()
        {
            var paths = new Paths { Folder = _folder };
            var dao = new DefinitionsDAO { Logger = LogManager.GetLogger("Logger"), KeyPaths = paths, PluginsPath = paths, ModuleOrderProvider = _savedOrder };
            var scope = _fixture.Container.BeginLifetimeScope(b =>
            {
                b.RegisterInstance(paths).As<IPluginsPath>();
                // The global event handler is registered per scope, so the loader's events in one
                // test stay within that test's scope.
                b.RegisterType<ExceleratorFactoryBase.GlobalEventHandler>().AsSelf().As<IHandleEvent<IGlobalEvent>>().InstancePerLifetimeScope();
                b.RegisterInstance(new ShownErrors { Shown = _shown }).As<IHandleEvent<AppExceptionEvent>>();
            });
            // The loader publishes through the scope's IEventPublisher, whose handlers include the
            // ShownErrors registered just above.
            return (dao, new AssemblyLoader(dao, scope, scope.Resolve<IEventPublisher>()));
        }

        [Fact]
        public void ModulesComeInTheSavedOrderAndOneIsCreatedOnceByItsFactory()
        {
            WriteDefinition("Stock", typeof(OrderFactory).FullName);
            WriteDefinition("Orders", typeof(OrderFactory).FullName);
            WriteDefinition("Payments", typeof(OrderFactory).FullName);
            // The broken file matches the pattern but is not valid XML; the asserted list shows it
            // is passed over without stopping the others.
            File.WriteAllText(Path.Combine(_folder, "Tests.Broken.AddinDef.xml"), "<not a definition");
            // Payments and Orders keep their saved order, and Stock, which has no saved place,
            // follows them.
            _savedOrder.Captions = new List<string> { "Payments", "Orders" };
            var (dao, loader) = Loader();

            var modules = dao.GetData();
            Assert.Equal(new[] { "Payments", "Orders", "Stock" }, modules.Select(m => m.Caption));

            // Index 1 in Payments, Orders, Stock is Orders, whose definition names OrderFactory.
            var created = loader.CreateObject(1);
            Assert.IsType<OrderExcelerator>(created);
            Assert.Equal("OrdersBrowse", created.BrowseComponentName);
            // The ribbon's ids end in the module's index; the same module is not created again.
            Assert.Same(created, loader.CreateObject("Excelerator_Module_1"));
            // Payments, at index 0, was never asked for, so it stays uncreated.
            Assert.Null(modules[0].ExObject);
        }

        [Fact]
        public void AModuleThatCannotBeCreatedIsShownAsAnErrorAndTriedAgainNextTime()
        {
            // The type name resolves to no type, so its factory cannot be made.
            WriteDefinition("Orders", "Prilelia.Tests.NoSuchFactory");
            var (dao, loader) = Loader();
            var definition = dao.GetData().Single();

            // Both calls return null. The two calls differ only in their flag, and the asserts
            // below show that just one error is shown between them.
            Assert.Null(loader.CreateObjectLogException(definition, true));
            Assert.Null(loader.CreateObjectLogException(definition, false));

            // ExObject stays null after the failure, which lets a later press try the module
            // again.
            Assert.Null(definition.ExObject);
            Assert.Single(_shown);
            Assert.Contains("Error creating ExceleratorFactory class:Prilelia.Tests.NoSuchFactory", _shown[0].Exception.InnerException.Message);
        }

        // An extension in the same file that names no module; it is passed over, not the end of
        // loading.
        public class UnplacedCustomisation : ICustomisationStartup
        {
            public List<string> AssemblyTypes => null;
            public void Initialise(object excelerator) { }
        }

        // A user's extension in the customisation plug-in folder, for the orders module.
        public class OrdersCustomisation : ICustomisationStartup
        {
            /// <summary>
            /// Static, so it collects across every creation in the process. The test asserts it
            /// empty before creating, to show GetData alone initialises nothing.
            /// </summary>
            public static readonly List<object> InitialisedWith = new List<object>();
            public List<string> AssemblyTypes => new List<string> { typeof(OrderFactory).FullName };
            public void Initialise(object excelerator) => InitialisedWith.Add(excelerator);
        }

        [Fact]
        public void ACustomisationStartUpIsInitialisedWithItsModuleWhenTheModuleIsCreated()
        {
            WriteDefinition("Orders", typeof(OrderFactory).FullName);
            Directory.CreateDirectory(Path.Combine(_folder, "Customisations"));
            // Copying the test assembly puts both customisation classes in the plug-in folder.
            // UnplacedCustomisation, whose AssemblyTypes is null, must not stop
            // OrdersCustomisation being found.
            File.Copy(typeof(OrdersCustomisation).Assembly.Location, Path.Combine(_folder, "Customisations", "OrdersCustomisation.dll"));
            var (dao, loader) = Loader();
            dao.GetData();
            Assert.Empty(OrdersCustomisation.InitialisedWith);

            var created = loader.CreateObject(0);

            // The customisation was initialised exactly once, and with the very object the loader
            // returned.
            Assert.Same(created, Assert.Single(OrdersCustomisation.InitialisedWith));
        }

        public void Dispose()
        {
            // The fixture goes first, then the folder and all the files the test wrote.
            _fixture.Dispose();
            Directory.Delete(_folder, true);
        }
    }
}
