/*
 * Builds one shared environment for the BOM client tests, in this order: it resets the demo
 * database with the repository's script, stores connection settings through the connection
 * service, and opens an Excel workbook whose sheet carries workbook names for the header and
 * detail fields. It then creates the BOM module from an Autofac container that holds eventing, the
 * Excel application and the dialog handler. AddinDialogs gives every confirmation its Answer and
 * records every client UI event.
 */
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.IO;
using System.Linq;
using Autofac;
using Autofac.Events;
using Prilelia.Excelerator;
using Prilelia.Excelerator.IxleVo.Standard;
using Prilelia.Excelerator.Types.Events;
using Prilelia.Sage1000.UI.Models;
using Prilelia.Sage1000.UI.Services;
using Excel = Microsoft.Office.Interop.Excel;

namespace Prilelia.Tests.IxleVoBOMClient
{
    /// <summary>What the add-in's dialogs answer: confirmations as set; messages are kept.</summary>
    public class AddinDialogs : IHandleEvent<DisplayConfirmationEvent>, IHandleEvent<IClientUIEvent>
    {
        /// <summary>
        /// This is read at the moment each confirmation is raised, so a test can change it between
        /// actions.
        /// </summary>
        public bool Answer = true;
        public readonly List<IClientUIEvent> Shown = new List<IClientUIEvent>();

        public void Handle(DisplayConfirmationEvent e) => e.Result = Answer;

        public void Handle(IClientUIEvent e) => Shown.Add(e);
    }

    /// <summary>
    /// The demo company's database, reset, with the connection saved as the connection dialog
    /// saves it; Excel with a bill of materials sheet; and the BOM module as the add-in makes it:
    /// through its factory, in a scope like the add-in's module scope, with the program's own
    /// licence check (which finds no licence here).
    /// </summary>
    public class BOMSheet
    {
        public Excel.Application Excel { get; } = new Excel.Application();
        public AddinDialogs Dialogs { get; } = new AddinDialogs();
        public Prilelia.Excelerator.BOM.BOMExcelerator BOM { get; }
        public Excel.Worksheet Sheet { get; }

        public BOMSheet()
        {
            string root = AppDomain.CurrentDomain.BaseDirectory;
            // Walks up one directory at a time to the one holding the reset script; TrimEnd drops
            // a trailing separator, since otherwise GetDirectoryName would return the same
            // directory.
            while (!File.Exists(Path.Combine(root, "scripts", "ixlevo-db.sh")))
                root = Path.GetDirectoryName(root.TrimEnd(Path.DirectorySeparatorChar));
            using (var reset = Process.Start(new ProcessStartInfo("bash", "scripts/ixlevo-db.sh reset") { WorkingDirectory = root, UseShellExecute = false }))
            {
                reset.WaitForExit();
                // A failed reset stops the fixture before Excel or the module is touched.
                if (reset.ExitCode != 0) throw new InvalidOperationException("scripts/ixlevo-db.sh reset failed");
            }
            SaveConnection(Path.Combine(root, "build", "ixlevo-db", "mysqld.sock"));

            Sheet = (Excel.Worksheet)Excel.Workbooks.Add().ActiveSheet;
            foreach (var (name, cells) in new[] { ("BOMHeaderDTO.Warehouse", "$B$1"), ("BOMHeaderDTO.Product", "$B$2"),
                ("BOMDetailDTO.ComponentWarehouse", "$A$5:$A$8"), ("BOMDetailDTO.ComponentCode", "$B$5:$B$8"), ("BOMDetailDTO.UsageQuantity", "$C$5:$C$8") })
            {
                // Each workbook name is the sheet name, two underscores and the field, and it
                // refers to the cells on that sheet: for a sheet named Sheet1,
                // Sheet1__BOMHeaderDTO.Product refers to =Sheet1!$B$2.
                Excel.ActiveWorkbook.Names.Add(Sheet.Name + "__" + name, "=" + Sheet.Name + "!" + cells);
            }

            var addin = new ContainerBuilder();
            addin.RegisterEventing();
            // There is one handler per lifetime scope, resolvable both as itself and as the
            // handler of global events.
            addin.RegisterType<ExceleratorFactoryBase.GlobalEventHandler>().As<ExceleratorFactoryBase.GlobalEventHandler, IHandleEvent<IGlobalEvent>>().InstancePerLifetimeScope();
            addin.RegisterInstance(Excel).As<Excel.Application>();
            addin.RegisterInstance(Dialogs).As<IHandleEvent<DisplayConfirmationEvent>, IHandleEvent<IClientUIEvent>>();
            // The factory builds the module from this container, and the cast exposes the concrete
            // BOMExcelerator type.
            BOM = (Prilelia.Excelerator.BOM.BOMExcelerator)((IExceleratorFactory)new Prilelia.Excelerator.BOM.ExceleratorFactory()).CreateExcelerator(addin.Build());
        }

        /// <summary>The demo company, saved as the connection dialog saves it (no module databases).</summary>
        private static void SaveConnection(string socket)
        {
            var services = (StandardExceleratorServices)ContainerProvider.GetContainer().Resolve<Prilelia.Excelerator.Standard.Interfaces.IStandardExceleratorServicesProvider>();
            var dialog = new StandardExceleratorServices.S1000ConnectionService
            {
                ConnectionServices = services.ConnectionServices, ConnectionConfig = services.ConnectionConfig, ExcelCompaniesDAO = services.ExcelCompaniesDAO
            };
            // Starts from the settings already stored, blocking on Result, and overwrites only the
            // fields set below.
            var settings = dialog.GetConnectionSettings(new Prilelia.DTO.Base.Models.TaskServiceArgs()).Result;
            // Password takes a SecureString, so the text is appended to it one character at a
            // time.
            var secret = new System.Security.SecureString();
            foreach (char c in "ixlevo") secret.AppendChar(c);
            settings.Server = socket;
            settings.Database = "ixlevo";
            settings.UserName = "ixlevo";
            settings.Password = secret;
            settings.IntegratedSecurity = false;
            settings.UseMasterConnection = false;
            settings.ModulesConfigurations = settings.AvailableModules.Select(m => new ModuleConfiguration(m, "")).ToList();
            dialog.SaveConnectionSettings(new DBConnectionParametersArgs(settings)).Wait();
        }

        /// <summary>
        /// Writes one cell; the tests pass null to empty it.
        /// </summary>
        public void Set(string address, object value) => Sheet.Range[address].Value = value;
    }
}
