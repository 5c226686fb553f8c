/*
 * Runs the nominal reconciliation module through a ModuleScope on account 1210. Post writes a
 * balanced journal between 1210 and 3000 directly through Sage's pending batch and returns the
 * 1210 posting's transaction id. Session puts a session header and its allocations onto the sheet.
 * Save sends the sheet through the module's service, and Outstanding reads a transaction's
 * remaining amount back through INominalReconciliationAPI. One test saves, downloads and re-saves
 * with allocations cleared; the other saves a session that does not total zero.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Autofac;
using Prilelia.Excelerator.Core;
using Prilelia.Excelerator.Sage200.NominalReconciliation;
using Prilelia.Excelerator.Sage200.Services.NominalReconciliation;
using Prilelia.Excelerator.Types.Interfaces;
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

namespace Prilelia.Tests.Sage200Fin
{
    // The nominal reconciliation module (024) as NominalReconciliationObjectBindings joins its sheet
    // service, layout and options, over its server (063) on the demo company.
    [Collection(SageCompany.Name)]
    public class NominalReconciliationModuleTests
    {
        private static ModuleScope Sheet()
        {
            var f = new ModuleScope(new StandardObjectBindings(), builder =>
            {
                builder.RegisterType<NominalReconciliationExceleratorService>().As<ExceleratorServicesBase>();
                builder.Register<IExcelMetaDataSource>(c =>
                {
                    var sageApp = c.Resolve<Prilelia.API.Types.Interfaces.ISageApplication>();
                    return new NominalReconcilliationsExcelMetadataSource(c.Resolve<IOptionsConfigurationService>(), () => sageApp.SageVersion);
                });
                // One options service per lifetime scope.
                builder.RegisterType<NominalReconciliationOptionsService>().As<IOptionsConfigurationService>().InstancePerLifetimeScope();
            });
            f.AddRange("NominalReconciliationDTO.AccountReference", "$A$2:$A$5");
            f.AddRange("NominalReconciliationDTO.CostCentre", "$B$2:$B$5");
            f.AddRange("NominalReconciliationDTO.Department", "$C$2:$C$5");
            f.AddRange("NominalReconciliationDTO.SessionID", "$D$2:$D$5");
            f.AddRange("NominalReconciliationDTO.SessionNarrative", "$E$2:$E$5");
            f.AddRange("NominalReconciliationDetailDTO.TransactionID", "$F$2:$F$5");
            f.AddRange("NominalReconciliationDetailDTO.AllocatedAmount", "$G$2:$G$5");
            f.AddRange("NominalReconciliationDetailDTO.OutstandingAmount", "$H$2:$H$5");
            return f;
        }

        // Posts a journal between the deposit account and capital; answers the deposit entry's id.
        private static int Post(decimal toDeposit)
        {
            // The unique narrative titles the batch and each of its items, which lets the 1210
            // posting be found after Post.
            var narrative = ServerModule.Unique("Recon");
            var journal = new PendingNominalBatchEntry { BatchTitle = narrative };
            // A positive amount debits 1210 and credits 3000. Post(-100m) gives 1210 a credit of
            // 100 and 3000 a debit of 100.
            foreach (var (account, amount) in new[] { ("1210", toDeposit), ("3000", -toDeposit) })
            {
                var item = journal.PendingNominalBatchItems.AddNew();
                item.NominalSpecification = new NominalSpecification { Reference = account, CostCentre = "", Department = "" };
                item.DebitAmount = amount > 0 ? amount : 0;
                item.CreditAmount = amount < 0 ? -amount : 0;
                item.Narrative = narrative;
            }
            journal.Post();
            // Scans posted nominal transactions for this narrative on 1210; Single fails unless
            // exactly one matches.
            return (int)new PersistentNLPostedNominalTrans().Cast<PersistentNLPostedNominalTran>()
                .Single(t => t.Narrative == narrative && t.AccountNumber == "1210").NLPostedNominalTran;
        }

        private static readonly NominalCodeDTO Deposit = new NominalCodeDTO("1210", "", "");

        /// <summary>
        /// Asks for the one transaction by id with only OutstandingAmount. Fully allocated
        /// transactions are included, so a settled one still comes back and reads 0. .Value throws
        /// if the amount is null.
        /// </summary>
        private static decimal Outstanding(INominalReconciliationAPI api, int id) =>
            api.GetPostedNominalAccountsByParameters(new NLTransactionsDataServiceArgs(new List<object> { id }, new List<string> { "OutstandingAmount" })
            { NominalCode = Deposit, ShowFullyAllocatedTransactions = true }).Single().OutstandingAmount.Value;

        /// <summary>
        /// Account, session and narrative go on row 2 only. Each item takes its own row from row 2
        /// down, with id in F, allocation in G and outstanding in H.
        /// </summary>
        private static void Session(ModuleScope f, object session, params (int Id, double? Allocated, double Outstanding)[] items)
        {
            f.Set("A2", "1210"); f.Set("D2", session); f.Set("E2", "Bank rec");
            var row = 2;
            foreach (var (id, allocated, outstanding) in items)
            {
                f.Set("F" + row, id); f.Set("G" + row, allocated); f.Set("H" + row, outstanding);
                row++;
            }
        }

        // The session on the sheet is saved into the reconciliation tables, its allocations
        // settling the transactions; downloaded again, then saved with the allocations cleared (as
        // Unallocate clears them), it gives the transactions back their outstanding amounts.
        [Fact]
        public void SaveBatch_SavesTheSession_AndTheDownloadedSessionUnallocates()
        {
            using (var f = Sheet())
            {
                var receipt = Post(100m);
                var payment = Post(-100m);
                // Session 0 stands for a new session. The receipt is allocated -100 and the
                // payment 100, so the allocations total zero.
                Session(f, 0, (receipt, -100.0, 100.0), (payment, 100.0, -100.0));
                var api = f.Api<INominalReconciliationAPI>();

                var saved = (NominalReconciliationBaseDTO)f.Save();

                Assert.Empty(saved.ErrorList);
                // The saved batch reports the new session's id under CustomValues["New"]; it is
                // converted to short to match SessionID.
                var sessionId = Convert.ToInt16(saved.CustomValues["New"]);
                Assert.Contains(api.GetNLReconciliationSessions(Deposit), s => s.SessionID == sessionId && s.SessionNarrative == "Bank rec");
                Assert.Equal(0m, Outstanding(api, receipt));

                // As the session browse puts the picked session on the cleared sheet.
                f.SheetIO.ClearAllRanges();
                // Passed by reference and advanced by each PutDTOToSheet, so the session lands
                // from row 2.
                var row = 1;
                foreach (var session in api.GetNLReconciliationSessionWithTrans(new NLReconDataServiceArgs(
                    new List<NominalCodeAndSession> { new NominalCodeAndSession(Deposit, sessionId) }, new List<string>())))
                    f.SheetIO.PutDTOToSheet(session, ref row);
                Assert.Equal(new[] { "1210", sessionId.ToString(), receipt + ":-100", payment + ":100" },
                    new[] { f.Get("A2"), f.Get("D2"), f.Get("F2") + ":" + f.Get("G2"), f.Get("F3") + ":" + f.Get("G3") }.Select(Convert.ToString));

                // Clearing both allocation cells and saving again undoes the allocation.
                f.Set("G2", null); f.Set("G3", null);
                Assert.Empty(f.Save().ErrorList);

                Assert.Equal(100m, Outstanding(api, receipt));
                // The payment's allocated amount is back to zero.
                Assert.Equal(0m, api.FetchAllocatedAmount(payment, 0));
            }
        }

        // Allocations that leave the session out of balance are refused against the session's
        // row, and nothing is saved.
        [Fact]
        public void SaveBatch_ASessionThatDoesNotBalance_FailsOnItsRow()
        {
            using (var f = Sheet())
            {
                var receipt = Post(50m);
                // Allocating -20 of the 50 leaves the session totalling -20, not zero.
                Session(f, 0, (receipt, -20.0, 50.0));
                var api = f.Api<INominalReconciliationAPI>();
                // The session count before the save, to show that nothing was added.
                var before = api.GetNLReconciliationSessions().Count;

                var saved = f.Save();

                // One error, against SourceId 1, the first row of the ranges.
                Assert.Equal(new[] { "1:The allocations of session 0 must total zero." }, saved.ErrorList.Select(e => e.SourceId + ":" + e.Description));
                Assert.Equal(before, api.GetNLReconciliationSessions().Count);
                // The receipt keeps its full 50 outstanding.
                Assert.Equal(50m, Outstanding(api, receipt));
            }
        }
    }
}
