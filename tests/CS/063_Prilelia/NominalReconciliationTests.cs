/*
 * Drives the nominal reconciliation server API through a container from ServerModule.Build with
 * StandardObjectBindings, resolved by ServerModule.Api so the licence flag is set. Each test posts
 * its own journals with Post, wraps sessions in a save batch with Session, and reads balances back
 * with Outstanding. The tests share one company through the SageCompany collection, so they run
 * one at a time, and the unique narrative lets Post find its own entry among earlier runs. One
 * test creates, queries, downloads and then unallocates a session, one checks that four kinds of
 * bad session are refused without side effects, and one checks the licence refusal.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Autofac;
using Prilelia.Sage200.Finance.Server.Types;
using Prilelia.Sage200.Finance.Server.Types.NominalReconciliation;
using Prilelia.Sage200.Finance.Types;
using Prilelia.Sage200.Finance.Types.Browse;
using Prilelia.Sage200.NominalReconciliation.Server;
using Prilelia.Tests.Sage200Modules;
using Sage.Accounting;
using Sage.Accounting.Common;
using Sage.Accounting.NominalLedger;
using Xunit;

namespace Prilelia.Tests.NominalReconciliationServer
{
    // The nominal reconciliation module's server API as its bindings join it, on transactions
    // posted to the demo company's deposit account.
    [Collection(SageCompany.Name)]
    public class NominalReconciliationTests
    {
        /// <summary>
        /// Empty cost centre and department; passed as the NominalCode filter of every query, and
        /// its reference matches the "1210" that Post and Session use.
        /// </summary>
        private static readonly NominalCodeDTO Deposit = new NominalCodeDTO("1210", "", "");

        // Posts a journal between the deposit account and capital; answers the deposit entry's id.
        private static int Post(decimal toDeposit)
        {
            // Used as both batch title and line narrative, and it is what the lookup after posting
            // searches by, so it must differ from every earlier run or Single would throw.
            var narrative = ServerModule.Unique("Recon");
            var journal = new PendingNominalBatchEntry { BatchTitle = narrative };
            foreach (var (account, amount) in new[] { ("1210", toDeposit), ("3000", -toDeposit) })
            {
                var item = journal.PendingNominalBatchItems.AddNew();
                item.NominalSpecification = new NominalSpecification { Reference = account, CostCentre = "", Department = "" };
                // A positive amount becomes a debit and a negative one a credit of its size:
                // Post(-100) credits 1210 by 100 and debits 3000 by 100; zero leaves both sides at
                // 0.
                item.DebitAmount = amount > 0 ? amount : 0;
                item.CreditAmount = amount < 0 ? -amount : 0;
                item.Narrative = narrative;
            }
            journal.Post();
            // Finds the posted entry by narrative and account 1210; Single throws if the post
            // produced none or more than one, and the NLPostedNominalTran value is cast to int as
            // the id.
            return (int)new PersistentNLPostedNominalTrans().Cast<PersistentNLPostedNominalTran>()
                .Single(t => t.Narrative == narrative && t.AccountNumber == "1210").NLPostedNominalTran;
        }

        /// <summary>
        /// One session on account 1210 per batch; each tuple becomes a detail line. Saving with
        /// session id 0 creates a session, whose id comes back in CustomValues["New"]; passing an
        /// existing id re-saves that session.
        /// </summary>
        private static NominalReconciliationBaseDTO Session(short sessionId, params (int id, decimal? allocated, decimal outstanding)[] items)
        {
            var session = new NominalReconciliationDTO { AccountReference = "1210", CostCentre = "", Department = "", SessionID = sessionId, SessionNarrative = "Bank rec", SourceId = 1 };
            foreach (var (id, allocated, outstanding) in items)
                session.NominalReconciliationItemList.Add(new NominalReconciliationDetailDTO { TransactionID = id, AllocatedAmount = allocated, OutstandingAmount = outstanding });
            var batch = new NominalReconciliationBaseDTO();
            batch.NominalReconciliationDTOList.Add(session);
            return batch;
        }

        /// <summary>
        /// ShowFullyAllocatedTransactions keeps a fully allocated transaction in the result, so an
        /// outstanding amount of 0 can be read; Single and Value throw if the id is not found or
        /// has no amount.
        /// </summary>
        private static decimal Outstanding(INominalReconciliationAPI api, int id) =>
            api.GetPostedNominalAccountsByParameters(new NLTransactionsDataServiceArgs(new List<object> { id }, new List<string> { "OutstandingAmount" })
            { NominalCode = Deposit, ShowFullyAllocatedTransactions = true }).Single().OutstandingAmount.Value;

        [Fact]
        public void SessionAllocatesTransactionsIsDownloadedAndUnallocated()
        {
            using (var container = ServerModule.Build(new StandardObjectBindings()))
            {
                var api = ServerModule.Api<INominalReconciliationAPI>(container);
                var receipt = Post(100m);
                var payment = Post(-100m);

                // Allocations -100 and +100 total zero, and each cancels its transaction's
                // outstanding amount.
                var saved = (NominalReconciliationBaseDTO)api.Save(Session(0, (receipt, -100m, 100m), (payment, 100m, -100m)));

                Assert.Empty(saved.ErrorList);
                var sessionId = Convert.ToInt16(saved.CustomValues["New"]);
                Assert.Contains(api.GetNLReconciliationSessions(Deposit), s => s.SessionID == sessionId && s.SessionNarrative == "Bank rec");
                Assert.Equal(0m, Outstanding(api, receipt));
                // Formatting with "0.##" turns -100.00 into "-100", so the receipt must show
                // exactly one allocation, of -100 in the new session.
                Assert.Equal(new[] { sessionId + ":-100" },
                    api.GetNLReconciliationAllocationsByParameters(new NLTransactionsDataServiceArgs(new List<object> { receipt }, new List<string>()) { NominalCode = Deposit })
                        .Select(a => a.SessionID + ":" + a.AllocatedAmount.Value.ToString("0.##")));

                // Downloads the session by account and id; each line should come back with the
                // allocated and outstanding amounts it was saved with.
                var download = api.GetNLReconciliationSessionWithTrans(new NLReconDataServiceArgs(
                    new List<NominalCodeAndSession> { new NominalCodeAndSession(Deposit, sessionId) }, new List<string>())).Single();
                Assert.Equal(new[] { receipt + ":-100:100", payment + ":100:-100" },
                    download.NominalReconciliationItemList.Select(i => i.TransactionID + ":" + i.AllocatedAmount.Value.ToString("0.##") + ":" + i.OutstandingAmount.ToString("0.##")));

                // Saving the session again without allocations unallocates both transactions.
                saved = (NominalReconciliationBaseDTO)api.Save(Session(sessionId, (receipt, 0m, 100m), (payment, 0m, -100m)));

                Assert.Empty(saved.ErrorList);
                Assert.Equal(100m, Outstanding(api, receipt));
                Assert.Equal(0m, api.FetchAllocatedAmount(payment, 0));
            }
        }

        [Fact]
        public void SessionsThatDoNotBalanceOrNameNoAccountFailAndSaveNothing()
        {
            using (var container = ServerModule.Build(new StandardObjectBindings()))
            {
                var api = ServerModule.Api<INominalReconciliationAPI>(container);
                var receipt = Post(50m);
                var before = api.GetNLReconciliationSessions().Count;

                // A single allocation of -20 leaves the session total at -20, not zero.
                var unbalanced = (NominalReconciliationBaseDTO)api.Save(Session(0, (receipt, -20m, 50m)));
                var unknown = Session(0, (receipt, 0m, 50m));
                unknown.NominalReconciliationDTOList[0].AccountReference = "8888";
                unknown = (NominalReconciliationBaseDTO)api.Save(unknown);
                // The two allocations balance (-60 + 60), so only the repeated transaction id can
                // fail this one.
                var over = (NominalReconciliationBaseDTO)api.Save(Session(0, (receipt, -60m, 50m), (receipt, 60m, 50m)));
                // Id 999999 is sent with outstanding 0; the receipt line alone is valid.
                var stranger = (NominalReconciliationBaseDTO)api.Save(Session(0, (receipt, 0m, 50m), (999999, 0m, 0m)));

                Assert.Equal(new[] { "The allocations of session 0 must total zero." }, unbalanced.ErrorList.Select(e => e.Description));
                Assert.Equal(new[] { "The nominal account 8888 does not exist." }, unknown.ErrorList.Select(e => e.Description));
                Assert.Equal(new[] { "Transaction " + receipt + " is listed more than once in the session." }, over.ErrorList.Select(e => e.Description));
                Assert.Equal(new[] { "The outstanding amount of transaction 999999 does not match the amount left to reconcile." }, stranger.ErrorList.Select(e => e.Description));
                // None of the four saves added a session, and the receipt keeps its full 50
                // outstanding.
                Assert.Equal(before, api.GetNLReconciliationSessions().Count);
                Assert.Equal(50m, Outstanding(api, receipt));
            }
        }

        [Fact]
        public void UnlicencedSaveIsRefused()
        {
            var licence = new ModuleLicence { Summary = new Prilelia.API.Types.Licence.LicenceDataDTO { IsLicenced = false } };
            using (var container = ServerModule.Build(new StandardObjectBindings(), licence))
            {
                var api = ServerModule.Api<INominalReconciliationAPI>(container);

                var ex = Assert.Throws<Prilelia.API.Types.Licence.LicenceException>(() => api.Save(Session(0)));

                // An empty session is enough: the refusal comes as a LicenceException whose
                // message names the module's product code.
                Assert.Equal("ES200NLRSTPR Error: Product not licenced", ex.Message);
            }
        }
    }
}
