using System;
using System.IO;
using System.Linq;
using AddinExpress.MSO;
using Autofac;
using Microsoft.Win32;
using Prilelia.API.Common;
using Prilelia.Excelerator;
using Prilelia.Excelerator.Sage200.Standard;
using Prilelia.Excelerator.Shared;
using Prilelia.Excelerator.Types.Interfaces;
using Prilelia.Excelerator.Types.MetaData;
using Prilelia.Tests.Excelerator;
using Prilelia.Tests.ExceleratorCore;
using Excel = Microsoft.Office.Interop.Excel;

namespace Prilelia.Tests.Sage200Shared
{
    // The order module of 002's tests as a Sage 200 module: a factory like 035's, whose bindings
    // join the module with the Standard client bindings (010, 034) in the module's scope.
    public class OrdersFactory : ExceleratorFactory
    {
        private class Bindings : Module
        {
            protected override void Load(ContainerBuilder builder)
            {
                builder.RegisterModule(new ExceleratorObjectBindings());
                builder.RegisterModule(new StandardClientObjectBindings());
                builder.RegisterType<OrderMetaDataSource>().As<Prilelia.API.Types.Interfaces.IMetaDataSource>();
                builder.RegisterType<OrderExcelMetaDataSource>().As<IExcelMetaDataSource>();
                builder.RegisterType<OrderOptionsService>().As<IOptionsConfigurationService>().SingleInstance();
                builder.RegisterModule(new OrderBindings());
            }
        }

        protected override Module ObjectConfiguration => new Bindings();
    }

    // Excel with the Sage 200 add-in, started as Excel starts it (as the host example does), with
    // the module definitions installed beside the add-in and the user's profile in a folder of
    // its own.
    public sealed class AddIn : IDisposable
    {
        public const string Collection = "Sage 200 add-in";

        private readonly string _profile = Path.Combine(Path.GetTempPath(), "Sage200AddIn" + Guid.NewGuid().ToString("N"));
        private readonly string _ordersDefinition = Path.Combine(DefinitionsFolder, "Prilelia.Sage200.Orders.AddinDef.xml");
        private const string SageKey = @"SOFTWARE\Sage\MMS";
        private readonly bool _sageKeyCreated;
        public readonly Excel.Application Excel = new Excel.Application();
        public readonly PeltaTo.AddinModule Module;

        public static string DefinitionsFolder => new KeyPaths().ConfigFilesDirectory();

        /// <param name="savedOrder">The user's order of the modules, by caption, when the user has one.</param>
        public AddIn(params string[] savedOrder)
        {
            // The Sage 200 client folder the add-in's assembly resolver looks for (in the
            // registry): here, where the Sage 200 stand-in is.
            using (var key = Registry.CurrentUser.CreateSubKey(SageKey))
            {
                if (key.GetValue("ClientInstallLocation") == null)
                {
                    key.SetValue("ClientInstallLocation", DefinitionsFolder);
                    _sageKeyCreated = true;
                }
            }
            Environment.SetEnvironmentVariable("XDG_DATA_HOME", Path.Combine(_profile, "local"));
            Environment.SetEnvironmentVariable("XDG_CONFIG_HOME", Path.Combine(_profile, "roaming"));
            if (savedOrder.Length > 0)
            {
                var orderFile = Path.Combine(_profile, "local", "Prilelia", "Excelerator", "StandardSage200ModuleList.xml");
                Directory.CreateDirectory(Path.GetDirectoryName(orderFile));
                ObjectXMLWCFSerializer<System.Collections.Generic.List<ModuleOrderDTO>>.Save(
                    savedOrder.Select((caption, i) => new ModuleOrderDTO { Description = caption, Order = i + 1 }).ToList(), orderFile);
            }
            var definition = new ExceleratorModuleDef
            {
                Caption = "Orders",
                AssemblyName = typeof(OrdersFactory).Assembly.Location,
                Path = typeof(OrdersFactory).Assembly.Location,
                AssemblyType = typeof(OrdersFactory).FullName,
                ModuleName = "Orders"
            };
            definition.ContextMenu.ComponentName = "Sage200Orders";
            definition.LargeMenuItems.Add(new ExMenuItem { Caption = "Save", MethodName = "SaveBatch" });
            ObjectXMLWCFSerializer<ExceleratorModuleDef>.Save(definition, _ordersDefinition);
            // The shipped module definitions, beside the add-in's assemblies (the test host runs
            // copies of them in a folder of their own).
            foreach (var shipped in Directory.GetFiles(AppDomain.CurrentDomain.BaseDirectory, "*.xml").Where(x => x.EndsWith(".AddinDef.xml") || x.EndsWith("ModuleList.xml")))
            {
                var copy = Path.Combine(DefinitionsFolder, Path.GetFileName(shipped));
                if (!File.Exists(copy)) File.Copy(shipped, copy);
            }

            Module = new PeltaTo.AddinModule();
            Module.OnConnection(Excel);
            Module.OnRibbonCreate("Microsoft.Excel.Workbook");
            Excel.Workbooks.Add();
            Module.OnStartupComplete();
        }

        public Excel.Worksheet Sheet => (Excel.Worksheet)Excel.ActiveSheet;

        /// <summary>The add-in's loader, which its container made.</summary>
        public ExceleratorLoader Loader => (ExceleratorLoader)typeof(PeltaTo.AddinModule)
            .GetField("ExceleratorLoader", System.Reflection.BindingFlags.Instance | System.Reflection.BindingFlags.NonPublic).GetValue(Module);

        public ADXRibbonTab Tab => Module.ComponentsOf<ADXRibbonTab>().Single();

        public ADXRibbonGroup Group(string caption) => Tab.Controls.OfType<ADXRibbonGroup>().Single(x => x.Caption == caption);

        /// <summary>Names a range of the sheet as the range designer does.</summary>
        public void AddRange(string rangeName, string address)
        {
            Excel.ActiveWorkbook.Names.Add(Sheet.Name + "__" + rangeName, "=" + Sheet.Name + "!" + address);
        }

        public void Dispose()
        {
            Module.OnBeginShutdown();
            Module.OnDisconnection();
            File.Delete(_ordersDefinition);
            if (_sageKeyCreated) Registry.CurrentUser.DeleteSubKeyTree(@"SOFTWARE\Sage");
            if (Directory.Exists(_profile)) Directory.Delete(_profile, true);
        }
    }
}
