/*
 * Runs the bill of materials API against the reset demo database, built from the module's XML
 * object definitions with the licence check swapped for LicenceCheckDouble. BOMCompany resets the
 * database and registers the double before the context is refreshed. It then points the context's
 * SageDBProvider at the local socket through the TSqlOnMariaDb provider. xUnit shares one
 * BOMCompany across the class, so licence state set by one test lasts until the next constructor
 * sets it again. The tests look up units, replace a stored bill and read back its revision,
 * validate a swapped component, and check that saving is refused without a licence.
 */
using System;
using System.Diagnostics;
using System.IO;
using System.Collections.Generic;
using System.Linq;
using Prilelia.API.Types.Core;
using Prilelia.API.Types.Licence;
using Prilelia.IxleVo.BOM;
using Prilelia.IxleVo.Common.SageConfiguration;
using Prilelia.IxleVo.Distribution.Types.ST;
using Prilelia.IxleVo.Finance.Types;
using Prilelia.IxleVo.Finance.Types.BOM;
using Spring.Context.Support;
using Xunit;

namespace Prilelia.Tests.IxleVoBOM
{
    /// <summary>The only test double: the licence check the program hands in as "LicenceCheck".</summary>
    public class LicenceCheckDouble : ILicenceCheck
    {
        /// <summary>
        /// GetLicenceSummary returns this for every product code; it stays null until Licensed is
        /// called.
        /// </summary>
        public LicenceDataDTO Summary { get; set; }
        public LicenceDataDTO GetLicenceSummary(string productCode) => Summary;
        public LicenceType LicenceType => LicenceType.Standard;
        /// <summary>
        /// Replaces the whole summary with a Standard licence marked as licensed or not.
        /// </summary>
        public void Licensed(bool licensed) => Summary = new LicenceDataDTO { IsLicenced = licensed, LicenceType = LicenceType.Standard };
    }

    /// <summary>
    /// The demo company's database, reset, and the bill of materials module as its object
    /// definitions join it, pointed at that database as the loader points the provider.
    /// </summary>
    public class BOMCompany
    {
        public XmlApplicationContext Context { get; }
        public LicenceCheckDouble Licence { get; } = new LicenceCheckDouble();

        public BOMCompany()
        {
            string root = AppDomain.CurrentDomain.BaseDirectory;
            while (!File.Exists(Path.Combine(root, "scripts", "ixlevo-db.sh")))
                root = Path.GetDirectoryName(root.TrimEnd(Path.DirectorySeparatorChar));
            using (var reset = Process.Start(new ProcessStartInfo("bash", "scripts/ixlevo-db.sh reset") { WorkingDirectory = root, UseShellExecute = false }))
            {
                reset.WaitForExit();
                if (reset.ExitCode != 0) throw new InvalidOperationException("scripts/ixlevo-db.sh reset failed");
            }
            // The false first argument leaves the context unrefreshed, so a singleton can be
            // registered before any object is built.
            Context = new XmlApplicationContext(false, null, "assembly://Prilelia.IxleVo.BOM/Prilelia.IxleVo.BOM/BOMObjects.xml");
            // This is registered before Refresh, which builds the context's singletons, so any of
            // them wired to LicenceCheck receives this instance.
            Context.ObjectFactory.RegisterSingleton("LicenceCheck", Licence);
            Context.Refresh();
            var provider = (SageDBProvider)Context.GetObject("SageDBProvider");
            // The database target and connection are set on the provider instance the context
            // returns, after Refresh.
            provider.TargetDbProvider = Spring.Data.Common.DbProviderFactory.GetDbProvider("TSqlOnMariaDb");
            provider.ConnectionString = "Server=" + Path.Combine(root, "build", "ixlevo-db", "mysqld.sock") + ";Database=ixlevo;User ID=ixlevo;Password=ixlevo";
        }
    }

    [Collection("IxleVo company")]
    public class BOMJobTests : IClassFixture<BOMCompany>
    {
        private readonly BOMCompany _company;
        private readonly IBOMAPI _api;

        public BOMJobTests(BOMCompany company)
        {
            _company = company;
            // Runs before every test, undoing a licence left off by UnlicensedSaveIsRefused on the
            // shared fixture.
            _company.Licence.Licensed(true);
            _api = (IBOMAPI)company.Context.GetObject("BOMAPI");
        }

        [Fact]
        public void ComponentUnitsAreLookedUp()
        {
            // Codes are trimmed before comparing, so padding in the stored code does not matter.
            Assert.Contains("EACH", _api.GetUnits().Select(u => u.Code.Trim()));
        }

        [Fact]
        public void ABillIsPickedFromTheStockCodesSavedOverTheStoredOneAndDownloaded()
        {
            var gadget = _api.GetStocks().Single(s => s.StockCode == "01GADGET");
            // Assert.Single checks that one bill comes back for the picked stock code and returns
            // it.
            var stored = Assert.Single(_api.GetData(new List<StockCodeBrowseDTO> { gadget }));
            Assert.Equal(new[] { "WIDGET", "PAINT" }, stored.BOMDetailList.Select(d => d.ComponentCode));

            // The stored bill is replaced by one line of three widgets; both warnings (the bill
            // exists, PAINT would go) are answered.
            var batch = new BOMBaseDTO { IgnoreAllWarnings = true };
            var bill = new BOMHeaderDTO { Warehouse = "01", Product = "GADGET" };
            bill.BOMDetailList.Add(new BOMDetailDTO { AssemblyWarehouse = "01", ProductCode = "GADGET", ComponentWarehouse = "01", ComponentCode = "WIDGET", UsageQuantity = 3, SequenceNumber = "0001" });
            batch.BOMHeaderList.Add(bill);
            // With IgnoreAllWarnings set, the save is expected to return no entries at all,
            // despite both warnings.
            Assert.Empty(_api.Save(batch).ErrorList);

            var saved = Assert.Single(_api.GetData(new List<StockCodeBrowseDTO> { gadget }));
            // Saving over the stored bill gives it revision 0002.
            Assert.Equal("0002", saved.RevisionNumber);
            var line = Assert.Single(saved.BOMDetailList);
            Assert.Equal(("WIDGET", 3.0), (line.ComponentCode, line.UsageQuantity.Value));
        }

        [Fact]
        public void AComponentSwappedOutIsWarnedOfThoughTheLineCountStays()
        {
            // A new bill of GADGET and PAINT is stored for WIDGET; then PAINT gives way to a
            // second GADGET line, so the bill keeps its two lines.
            BOMBaseDTO Bill(string secondComponent, EnumLineType secondType, bool ignoreWarnings)
            {
                var batch = new BOMBaseDTO { IgnoreAllWarnings = ignoreWarnings };
                var bill = new BOMHeaderDTO { Warehouse = "01", Product = "WIDGET" };
                bill.BOMDetailList.Add(new BOMDetailDTO { AssemblyWarehouse = "01", ProductCode = "WIDGET", ComponentWarehouse = "01", ComponentCode = "GADGET", UsageQuantity = 2, SequenceNumber = "0001" });
                bill.BOMDetailList.Add(new BOMDetailDTO { AssemblyWarehouse = "01", ProductCode = "WIDGET", ComponentWarehouse = "01", ComponentCode = secondComponent, LineType = secondType, UsageQuantity = 1, SequenceNumber = "0002" });
                batch.BOMHeaderList.Add(bill);
                return batch;
            }
            // First stores the GADGET and PAINT bill for WIDGET, with PAINT as line type SM and
            // warnings ignored.
            Assert.Empty(_api.Save(Bill("PAINT", EnumLineType.SM, true)).ErrorList);

            // This calls Validate, not Save, with warnings not ignored; a null Parameters counts
            // as empty, and the joined parameters must name PAINT.
            Assert.Contains(_api.Validate(Bill("GADGET", EnumLineType.ST, false)), e => e.MessageId == "DetailCountWarning" && string.Join(",", e.Parameters ?? new string[0]).Contains("PAINT"));
        }

        [Fact]
        public void UnlicensedSaveIsRefused()
        {
            _company.Licence.Licensed(false);
            var batch = new BOMBaseDTO();
            batch.BOMHeaderList.Add(new BOMHeaderDTO { Warehouse = "01", Product = "GADGET" });
            // Save throws rather than returning its error list, and only whether the message
            // contains "not licenced" is checked.
            Assert.Contains("not licenced", Assert.ThrowsAny<Exception>(() => _api.Save(batch)).Message);
        }
    }
}
