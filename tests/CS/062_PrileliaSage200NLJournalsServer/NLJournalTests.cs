/*
 * Runs the NL journals server API, built from StandardObjectBindings through ServerModule, against
 * the shared company. Line, Journal and Batch build journals the way a sheet is read: each journal
 * line has one row, and each journal takes the row of its first line. The tests post a journal and
 * read it back, hold one and then post it over itself, fail bad rows, let one failing journal fail
 * a whole batch, refuse a save without a licence, and print the day book report.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using Autofac;
using Prilelia.DTO.Base.Models;
using Prilelia.Sage200.Finance.Server.Types.NominalLedger;
using Prilelia.Sage200.Finance.Types.NominalLedger;
using Prilelia.Sage200.NLJournals.Server;
using Prilelia.Tests.Sage200Modules;
using Xunit;

namespace Prilelia.Tests.NLJournalsServer
{
    // The NL journals module's server API as its bindings join it, against the demo company.
    [Collection(SageCompany.Name)]
    public class NLJournalTests
    {
        /// <summary>
        /// One side of each line is null. Cost centre and department default to empty.
        /// </summary>
        private static NLJournalDetailDTO Line(string account, decimal? debit, decimal? credit, string costCentre = "", string department = "")
        {
            var line = new NLJournalDetailDTO { DebitAmount = debit, CreditAmount = credit };
            line.NominalAccountDTO.AccountReference = account;
            line.NominalAccountDTO.CostCentre = costCentre;
            line.NominalAccountDTO.Department = department;
            return line;
        }

        private static NLJournalBaseDTO Batch(params NLJournalDTO[] journals)
        {
            var batch = new NLJournalBaseDTO();
            var row = 1;
            // As the sheet is read: a journal starts on the row of its first line.
            foreach (var journal in journals)
            {
                journal.SourceId = row;
                foreach (var line in journal.JournalDetailDTOList) line.SourceId = row++;
                batch.NLJournalList.Add(journal);
            }
            return batch;
        }

        private static NLJournalDTO Journal(string narrative, string type, params NLJournalDetailDTO[] lines)
        {
            // The date is always today's. A null type is passed on as it stands.
            var journal = new NLJournalDTO { Narrative = narrative, JournalType = type, JournalDate = DateTime.Today };
            foreach (var line in lines) journal.JournalDetailDTOList.Add(line);
            return journal;
        }

        [Fact]
        public void PostedJournalReadsBackItsNumberAndDownloadsByIt()
        {
            using (var container = ServerModule.Build(new StandardObjectBindings()))
            {
                var api = ServerModule.Api<INLJournalAPI>(container);
                var narrative = ServerModule.Unique("Accrual");
                // A 250 debit on 7100 with cost centre and department, balanced by a 250 credit on
                // 1200.
                var journal = Journal(narrative, null, Line("7100", 250m, null, "AD", "01"), Line("1200", null, 250m));

                var saved = (NLJournalBaseDTO)api.Save(Batch(journal));

                Assert.Empty(saved.ErrorList);
                var posted = saved.NLJournalList.Single();
                // A journal saved with no type comes back as POST.
                Assert.Equal("POST", posted.JournalType);
                Assert.False(string.IsNullOrEmpty(posted.Reference));

                // As the posted-journal browse downloads: the list, then the chosen numbers.
                var listed = api.GetPostedJournals(new BrowseGetDataArgs()).Single(b => b.Identifier == posted.Reference);
                Assert.Equal(narrative, listed.Narrative);
                var download = api.GetPostedJournalsDetails(new BrowseGetDataArgs(new List<object> { listed.Identifier }, null)).Single();
                Assert.Equal(narrative, download.Narrative);
                // Unset amounts read back as 0. The strings are sorted so the line order of the
                // download does not matter.
                Assert.Equal(new[] { "1200:0:250", "7100:250:0" },
                    download.JournalDetailDTOList.Select(d => d.NominalAccountDTO.AccountReference + ":" + d.DebitAmount + ":" + d.CreditAmount).OrderBy(s => s));
            }
        }

        [Fact]
        public void HeldJournalIsDownloadedUnpostedAndPostedWhenSavedAgain()
        {
            using (var container = ServerModule.Build(new StandardObjectBindings()))
            {
                var api = ServerModule.Api<INLJournalAPI>(container);
                var narrative = ServerModule.Unique("Held");
                var saved = (NLJournalBaseDTO)api.Save(Batch(Journal(narrative, "HOLD", Line("6200", 40m, null, "AD", "01"), Line("9998", null, 40m))));

                Assert.Empty(saved.ErrorList);
                // The narrative is matched, so exactly one held journal must carry it.
                var listed = api.GetUnPostedJournals(new BrowseGetDataArgs()).Single(b => b.Narrative == narrative);
                var held = api.GetHeldJournalsDetail(new BrowseGetDataArgs(new List<object> { listed.Identifier }, null)).Single();
                Assert.Equal("HOLD", held.JournalType);
                Assert.Equal(new[] { "6200:40:0", "9998:0:40" },
                    held.JournalDetailDTOList.Select(d => d.NominalAccountDTO.AccountReference + ":" + d.DebitAmount + ":" + d.CreditAmount).OrderBy(x => x));

                // Saving the held journal again as POST, with leave to overwrite, posts it.
                var post = Journal(narrative, "POST", Line("6200", 45m, null, "AD", "01"), Line("9998", null, 45m));
                post.OverwriteJournal = true;
                saved = (NLJournalBaseDTO)api.Save(Batch(post));

                Assert.Empty(saved.ErrorList);
                Assert.DoesNotContain(api.GetUnPostedJournals(new BrowseGetDataArgs()), b => b.Narrative == narrative);
                Assert.Equal(new[] { "6200:45:0", "9998:0:45" },
                    api.GetPostedJournal(post.Reference).JournalDetailDTOList.Select(d => d.NominalAccountDTO.AccountReference + ":" + d.DebitAmount + ":" + d.CreditAmount).OrderBy(x => x));
            }
        }

        [Fact]
        public void UnknownAccountAndUnbalancedJournalFailPerRowAndNothingIsPosted()
        {
            using (var container = ServerModule.Build(new StandardObjectBindings()))
            {
                var api = ServerModule.Api<INLJournalAPI>(container);
                var unknown = Journal(ServerModule.Unique("Unknown"), null, Line("8888", 10m, null), Line("1200", null, 10m));
                var unbalanced = Journal(ServerModule.Unique("Unbalanced"), null, Line("4000", 10m, null), Line("1200", null, 9m));

                var saved = (NLJournalBaseDTO)api.Save(Batch(unknown, unbalanced));

                var errors = saved.ErrorList.Select(e => e.SourceId + " " + e.MessageId + ": " + e.Description).ToList();
                // Row 1 is the first journal's first line and row 3 is the second journal's first
                // line, as Batch numbered them.
                Assert.Contains("1 InvalidNominalCode: The specified nominal is not valid.", errors);
                Assert.Contains("3 JournalDoesNotBalance: This journal does not balance.", errors);
                // Neither journal got a reference.
                Assert.All(saved.NLJournalList, j => Assert.True(string.IsNullOrEmpty(j.Reference)));
            }
        }

        // A failing journal fails the batch even when a sound journal follows it.
        [Fact]
        public void SoundJournalAfterAFailingOneIsNotPosted()
        {
            using (var container = ServerModule.Build(new StandardObjectBindings()))
            {
                var api = ServerModule.Api<INLJournalAPI>(container);
                var unknown = Journal(ServerModule.Unique("Unknown"), null, Line("8888", 10m, null), Line("1200", null, 10m));
                var sound = Journal(ServerModule.Unique("Sound"), null, Line("4000", 10m, null), Line("1200", null, 10m));

                var saved = (NLJournalBaseDTO)api.Save(Batch(unknown, sound));

                Assert.NotEmpty(saved.ErrorList);
                // The sound journal is left without a reference too.
                Assert.All(saved.NLJournalList, j => Assert.True(string.IsNullOrEmpty(j.Reference)));
            }
        }

        [Fact]
        public void UnlicencedSaveIsRefused()
        {
            var licence = new ModuleLicence { Summary = new Prilelia.API.Types.Licence.LicenceDataDTO { IsLicenced = false } };
            using (var container = ServerModule.Build(new StandardObjectBindings(), licence))
            {
                var api = ServerModule.Api<INLJournalAPI>(container);
                var journal = Journal(ServerModule.Unique("Refused"), null, Line("4000", 10m, null), Line("1200", null, 10m));

                var ex = Assert.Throws<Prilelia.API.Types.Licence.LicenceException>(() => api.Save(Batch(journal)));

                Assert.Equal("ES200NLJSTPR Error: Product not licenced", ex.Message);
                // The refusal throws before a reference is set.
                Assert.True(string.IsNullOrEmpty(journal.Reference));
            }
        }

        [Fact]
        public void DayBookReportIsWrittenForTheAccounts()
        {
            using (var container = ServerModule.Build(new StandardObjectBindings()))
            {
                var api = ServerModule.Api<INLJournalAPI>(container);

                // Prints the given accounts with the named report file and returns true; the
                // report file text must name account 1200.
                Assert.True(api.PrintItems(new List<string> { "1200" }, "NL Transactions.report"));

                var report = File.ReadAllText(Sage.Accounting.Reporting.Report.LastFile);
                Assert.Contains("ACCOUNT_NUMBER = 1200", report);
            }
        }
    }
}
