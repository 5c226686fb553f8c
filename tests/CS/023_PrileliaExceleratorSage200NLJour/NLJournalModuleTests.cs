/*
 * Runs the NL journals module through a ModuleScope. Sheet registers the module's service,
 * metadata, options and range validator and names the journal ranges. Rent writes a balanced
 * two-line journal, Save posts the sheet, and INLJournalAPI reads the result back. _options
 * belongs to the test instance and is registered as the scope's options service. A test that fills
 * Defaults before calling Sheet therefore has those option values in its scope. xUnit creates a
 * new class instance per test, so the values do not carry into other tests.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Autofac;
using Prilelia.DTO.Base;
using Prilelia.DTO.Base.Models;
using Prilelia.Excelerator.Core;
using Prilelia.Excelerator.Sage200.NLJournals;
using Prilelia.Excelerator.Sage200.Services.NLJournals;
using Prilelia.Excelerator.Types.Configuration;
using Prilelia.Excelerator.Types.Interfaces;
using Prilelia.Sage200.Finance.Server.Types.NominalLedger;
using Prilelia.Sage200.Finance.Types.NominalLedger;
using Prilelia.Sage200.NLJournals.Server;
using Prilelia.Tests.Sage200Modules;
using Xunit;

namespace Prilelia.Tests.Sage200Fin
{
    // The journal module's options, kept under the tests' own application name.
    public class JournalOptions : NLJournalsOptionsService
    {
        /// <summary>
        /// Keyed by option key; each value replaces the default of the option with that key.
        /// </summary>
        public readonly Dictionary<string, string> Defaults = new Dictionary<string, string>();

        protected override string ApplicationName => "Sage200NLJournalsTests";

        /// <summary>
        /// Only keys that match a definition take effect, because WithDefaults walks the
        /// definitions and not the dictionary.
        /// </summary>
        protected override OptionDefinitionList OptionDefinitions() => ModuleScope.WithDefaults(base.OptionDefinitions(), Defaults);
    }

    // The NL journals module (023) as NLJournalsObjectBindings joins its sheet service, layout,
    // options and range rules, over its server (062) on the demo company.
    [Collection(SageCompany.Name)]
    public class NLJournalModuleTests
    {
        /// <summary>
        /// The same instance is registered into every scope this test builds.
        /// </summary>
        private readonly JournalOptions _options = new JournalOptions();

        /// <summary>
        /// With no ranges given, the sheet gets the Journal layout; with any given, it gets exactly
        /// those and none of Journal's.
        /// </summary>
        private ModuleScope Sheet(params (string Range, string Address)[] ranges)
        {
            var f = new ModuleScope(new StandardObjectBindings(), builder =>
            {
                // ModuleScope.Service resolves this registration for Save and RangeIssues.
                builder.RegisterType<NLJournalsExceleratorService>().As<ExceleratorServicesBase>();
                builder.Register<IExcelMetaDataSource>(c =>
                {
                    var sageApp = c.Resolve<Prilelia.API.Types.Interfaces.ISageApplication>();
                    return new NLJournalsExcelMetaDataSource(c.Resolve<IOptionsConfigurationService>(), () => sageApp.SageVersion);
                });
                builder.RegisterInstance(_options).As<IOptionsConfigurationService>();
                // The journal range rules replace the base RangeStatusValidator and are built from
                // three of the scope's services.
                builder.Register<RangeStatusValidator>(c => new NLJournalsRangeStatusValidator(c.Resolve<ISpreadsheetIO>(),
                    c.Resolve<IReadonlyRangeGroupStatusCache>(), c.Resolve<IExcelMetaDataCache>()));
            });
            foreach (var (range, address) in ranges.Length > 0 ? ranges : Journal)
                f.AddRange(range, address);
            return f;
        }

        // A journal sheet of four rows: the journal on its first row, its lines on every row.
        private static readonly (string, string)[] Journal =
        {
            ("NLJournalDTO.Narrative", "$A$2:$A$5"), ("NLJournalDTO.JournalType", "$B$2:$B$5"), ("NLJournalDTO.JournalDate", "$C$2:$C$5"),
            ("NLJournalDetailDTO.NominalAccountDTO.AccountReference", "$D$2:$D$5"), ("NLJournalDetailDTO.NominalAccountDTO.CostCentre", "$E$2:$E$5"),
            ("NLJournalDetailDTO.NominalAccountDTO.Department", "$F$2:$F$5"), ("NLJournalDetailDTO.DebitAmount", "$G$2:$G$5"),
            ("NLJournalDetailDTO.CreditAmount", "$H$2:$H$5"), ("NLJournalDTO.Reference", "$I$2:$I$5"), ("NLJournalDetailDTO.TaxCodeDescription", "$J$2:$J$5")
        };

        /// <summary>
        /// Uses two rows. The given row holds the journal header and a debit of amount to 7100,
        /// cost centre AD, department 01. The next row holds the credit of amount to 1200. The
        /// leading apostrophe makes Excel keep 01 as text.
        /// </summary>
        private static void Rent(ModuleScope f, int row, string narrative, string type, double amount)
        {
            f.Set("A" + row, narrative); f.Set("B" + row, type); f.Set("C" + row, DateTime.Today);
            f.Set("D" + row, "7100"); f.Set("E" + row, "AD"); f.Set("F" + row, "'01"); f.Set("G" + row, amount);
            f.Set("D" + (row + 1), "1200"); f.Set("H" + (row + 1), amount);
        }

        /// <summary>
        /// Each line becomes "account:debit:credit", and the list is sorted so line order does not
        /// matter. A 250 rent journal gives "1200:0:250,7100:250:0".
        /// </summary>
        private static string Lines(NLJournalDTO journal) =>
            string.Join(",", journal.JournalDetailDTOList.Select(d => d.NominalAccountDTO.AccountReference + ":" + d.DebitAmount + ":" + d.CreditAmount).OrderBy(s => s));

        [Fact]
        public void SaveBatch_PostsTheJournalOnTheSheet()
        {
            using (var f = Sheet())
            {
                // The narrative from ServerModule.Unique is how the posted journal is found again.
                var narrative = ServerModule.Unique("Rent");
                Rent(f, 2, narrative, null, 250.0);
                var api = f.Api<INLJournalAPI>();

                var saved = (NLJournalBaseDTO)f.Save();

                Assert.Empty(saved.ErrorList);
                var journal = saved.NLJournalList.Single();
                // A blank type on the sheet comes back as POST.
                Assert.Equal("POST", journal.JournalType);
                Assert.Equal("1200:0:250,7100:250:0", Lines(api.GetPostedJournal(journal.Reference)));
                Assert.Equal(narrative, api.GetPostedJournal(journal.Reference).Narrative);
            }
        }

        // Held, the journal waits unposted; with the option to overwrite held journals of the
        // same title, saving it again as POST posts the sheet's version.
        [Fact]
        public void SaveBatch_HoldsAJournal_AndTheOverwriteOptionPostsItLater()
        {
            // Set before Sheet, so the options service of the new scope already has it.
            _options.Defaults["OverwriteJournalExist"] = "True";
            using (var f = Sheet())
            {
                var narrative = ServerModule.Unique("Held rent");
                Rent(f, 2, narrative, "HOLD", 40.0);
                var api = f.Api<INLJournalAPI>();

                Assert.Empty(f.Save().ErrorList);
                Assert.Contains(api.GetUnPostedJournals(new BrowseGetDataArgs()), j => j.Narrative == narrative);

                // Same narrative, now POST with both sides 45. The overwrite option lets this save
                // post in place of the held journal.
                f.Set("B2", "POST"); f.Set("G2", 45.0); f.Set("H3", 45.0);
                var posted = ((NLJournalBaseDTO)f.Save()).NLJournalList.Single();

                // The held copy has left the unposted list, and the posted one carries the new 45
                // amounts.
                Assert.DoesNotContain(api.GetUnPostedJournals(new BrowseGetDataArgs()), j => j.Narrative == narrative);
                Assert.Equal("1200:0:45,7100:45:0", Lines(api.GetPostedJournal(posted.Reference)));
            }
        }

        // A harmless mistake comes back against its row, and nothing of the batch is posted.
        [Fact]
        public void SaveBatch_AnUnknownAccountOrAnUnbalancedJournal_FailsOnItsRow()
        {
            using (var f = Sheet())
            {
                Rent(f, 2, ServerModule.Unique("Unknown"), null, 10.0);
                // Replaces the first journal's debit account with 8888, which the company does not
                // know.
                f.Set("D2", "8888");
                Rent(f, 4, ServerModule.Unique("Unbalanced"), null, 10.0);
                // The second journal debits 10 on row 4 but credits only 9 on row 5.
                f.Set("H5", 9.0);

                // The reference range tells one journal of the sheet from the next.
                f.Set("I2", "J1"); f.Set("I4", "J2");

                var saved = (NLJournalBaseDTO)f.Save();

                // SourceId counts rows from the range's first row as 1. The bad account on sheet
                // row 2 gives 1, and the unbalanced journal starting on row 4 gives 3.
                Assert.Contains(saved.ErrorList, e => e.MessageId == "InvalidNominalCode" && Convert.ToInt32(e.SourceId) == 1);
                Assert.Contains(saved.ErrorList, e => e.MessageId == "JournalDoesNotBalance" && Convert.ToInt32(e.SourceId) == 3);
                // Both journals return in the list, and neither is marked Saved.
                Assert.Equal(2, saved.NLJournalList.Count);
                Assert.DoesNotContain(saved.NLJournalList, j => j.UpdateStatus == UpdateStatusEnum.Saved);
            }
        }

        // The journal sheet's own range rules stop a validation before anything is read.
        [Fact]
        public void ValidateBatch_ChecksTheAmountAndRecurrenceRangesOfTheSheet()
        {
            // The account range is part of every layout tried below.
            var account = ("NLJournalDetailDTO.NominalAccountDTO.AccountReference", "$D$2:$D$5");
            string[] Issues(params (string, string)[] ranges)
            {
                // Each call builds and disposes its own scope; ?. passes on a null issue list as
                // null.
                using (var f = Sheet(ranges)) return f.RangeIssues()?.Select(i => i.MessageId).ToArray();
            }

            // Value with DebitAmount gives CannotCombineDebitCreditValue. DebitAmount without
            // CreditAmount gives MustUseCreditAndDebit. Value with NoOfRecurrences gives
            // MustUseAllRecurringRanges. Value with Narrative raises no issues at all.
            Assert.Contains("CannotCombineDebitCreditValue", Issues(account, ("NLJournalDetailDTO.Value", "$E$2:$E$5"), ("NLJournalDetailDTO.DebitAmount", "$F$2:$F$5")));
            Assert.Contains("MustUseCreditAndDebit", Issues(account, ("NLJournalDetailDTO.DebitAmount", "$F$2:$F$5")));
            Assert.Contains("MustUseAllRecurringRanges", Issues(account, ("NLJournalDetailDTO.Value", "$E$2:$E$5"), ("NLJournalDTO.NoOfRecurrences", "$A$2:$A$5")));
            Assert.Null(Issues(account, ("NLJournalDetailDTO.Value", "$E$2:$E$5"), ("NLJournalDTO.Narrative", "$A$2:$A$5")));
        }

        // A posted journal picked by its number in the download browse comes onto the sheet with
        // its lines, as the module puts the browse's journals on the sheet.
        [Fact]
        public void DownloadPostedJournal_PutsTheJournalAndItsLinesOnTheSheet()
        {
            using (var f = Sheet())
            {
                var narrative = ServerModule.Unique("Download");
                Rent(f, 2, narrative, null, 60.0);
                // After the save, columns A to J of rows 2 and 3 are blanked before the download.
                var reference = ((NLJournalBaseDTO)f.Save()).NLJournalList.Single().Reference;
                for (var row = 2; row <= 3; row++) foreach (var c in "ABCDEFGHIJ") f.Set(c.ToString() + row, null);

                // Fetches the posted journal's details by its reference.
                var picked = f.Api<INLJournalAPI>().GetPostedJournalsDetails(new BrowseGetDataArgs(new List<object> { reference }, null));
                // Passed by reference starting at 1; the assertions show the journal landing on
                // sheet row 2.
                var row1 = 1;
                f.SheetIO.PutDTOListToSheet(picked, ref row1);

                Assert.Equal(new[] { narrative, reference, "POST" }, new[] { "A2", "I2", "B2" }.Select(c => Convert.ToString(f.Get(c))));
                // Empty cells read back as null, and ?? 0 turns them into 0, so the credit line
                // reads "1200:0:60".
                Assert.Equal(new[] { "1200:0:60", "7100:60:0" },
                    new[] { 2, 3 }.Select(r => f.Get("D" + r) + ":" + (f.Get("G" + r) ?? 0) + ":" + (f.Get("H" + r) ?? 0)).OrderBy(s => s));
            }
        }
    }
}
