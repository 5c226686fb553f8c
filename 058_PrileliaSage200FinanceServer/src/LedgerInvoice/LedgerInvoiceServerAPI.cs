/*
 * Validates, saves and reads trade ledger invoices held as a batch DTO whose children are invoice
 * headers carrying live Sage instruments. InternalSave validates in Save mode and then updates
 * each valid, non-ignored invoice inside one in-memory rollback transaction, committing only if no
 * save-start handler cancels. URNs set during that loop are cleared again on cancel or exception.
 * InternalValidate configures the shared group validator for each mode and disposes the Sage
 * objects unless they are kept for a save. InvoiceSageObjectDisposal releases instruments, project
 * coordinators and line objects, and both saving and tax calculation call it in finally blocks.
 */
using Prilelia.API.Common;
using Prilelia.API.Common.Validation;
using Prilelia.DTO.Base;
using Prilelia.DTO.Base.Enums;
using Prilelia.DTO.Base.Models;
using Prilelia.Sage200.Finance.Server.Helper;
using Prilelia.Sage200.Finance.Server.NominalLedger;
using Prilelia.Sage200.Finance.Server.ProjectAccounting;
using Prilelia.Sage200.Finance.Server.Types;
using Prilelia.Sage200.Finance.Server.Validation;
using Prilelia.Sage200.Finance.Types;
using Prilelia.Sage200.Server.Core;
using Prilelia.Sage200.Server.Types;
using Prilelia.Sage200.Types;
using Sage.Accounting.TradeLedger;
using Sage.ObjectStore;
using System;
using System.Collections.Generic;
using System.Linq;
using System.Runtime.Serialization;
using Prilelia.Sage200.Finance.Types.Browse;

namespace Prilelia.Sage200.Finance.Server.LedgerInvoice
{
    [DataContract]
    public abstract class LedgerInvoiceServerAPI<TBase, THeader> : Ledger.LedgerBaseServerAPI, ILedgerInvoiceAPI<THeader>
        where TBase : LedgerBaseDTO, new()
        where THeader : LedgerDTO
    {
        private const RollbackStorageType TransactionRollbackStorage = RollbackStorageType.InMemory;

        private readonly LedgerInvoiceSDAO LedgerInvoiceSDAO;

        /// <summary>
        /// One validator instance serves every call, so InternalValidate resets its ValidationMode,
        /// FastValidate and PreserveSageObjects before each Validate.
        /// </summary>
        private readonly TradingInstrumentGroupValidator<THeader> TradingInstrumentGroupValidator;
        protected readonly IProjectItemSDAO ProjectItemSDAO;

        protected LedgerInvoiceServerAPI(IAPIServiceAggregate apiServiceAggregate,
            IProjectItemSDAO projectItemSDAO,
            TradingInstrumentGroupValidator<THeader> tradingInstrumentGroupValidator,
            ILedgerInvoiceSDAO ledgerInvoiceSDAO,
            INominalAccountSDAO nominalAccountSDAO,
            INominalTransactionAnalysisSDAO nominalTransactionAnalysisSDAO, IPrintingService printingService) :
            base(apiServiceAggregate, nominalAccountSDAO, nominalTransactionAnalysisSDAO, printingService)
        {
            ProjectItemSDAO = projectItemSDAO ?? throw new ArgumentNullException(nameof(projectItemSDAO));
            this.TradingInstrumentGroupValidator = tradingInstrumentGroupValidator ??
                                                   throw new ArgumentNullException(nameof(tradingInstrumentGroupValidator));
            // The cast runs before the null check, so an ILedgerInvoiceSDAO of another type throws
            // InvalidCastException, not ArgumentNullException.
            this.LedgerInvoiceSDAO = (LedgerInvoiceSDAO)ledgerInvoiceSDAO ??
                                     throw new ArgumentNullException(nameof(ledgerInvoiceSDAO));
        }

        public override MainBusinessDTO InternalSave(MainBusinessDTO batchDTO)
        {
            var trueCount = batchDTO.TrueChildTotal;
            // Counting starts at AlreadyProcessed, not zero: with AlreadyProcessed 10 and
            // TrueChildTotal 25 the first invoice saved here shows "(10/25)".
            var counter = batchDTO.AlreadyProcessed;

            try
            {
                // A non-empty ErrorList after Save-mode validation returns the batch unsaved; the
                // finally block still disposes its Sage objects.
                if (InternalValidate((TBase)batchDTO, ValidationMode.Save).ErrorList.Count != 0)
                    return batchDTO;

                // All invoice updates share this transaction, so nothing is committed unless the
                // loop ends without cancellation or exception.
                using (var transaction = new PersistentObjectTransaction(TransactionRollbackStorage))
                {
                    var isCanceled = false;
                    foreach (var invoice in batchDTO.Children.Cast<THeader>()
                        .Where(i => i.IsValid && !i.IsIgnored))
                    {
                        // A refused start event cancels the whole batch, including invoices
                        // already updated in this loop, because Commit is then skipped.
                        if (!RaiseSaveStartEvent(CurrentModule, invoice))
                        {
                            isCanceled = true;
                            break;
                        }

                        var instrument = (TradingNotificationInstrument)invoice.SageObject;
                        EventPublisher.Publish(
                            new ShowProgressEvent(
                                $"Saving invoice {invoice.Reference} for an account {invoice.AccountReference} ({counter}/{trueCount})"));
                        DTOBaseUtils.DebugPrint($"Saving invoice {invoice.Reference} for an account {invoice.AccountReference} ({counter}/{trueCount})");
                        // The counter advances even for invoices that are skipped below.
                        counter++;

                        // The filter already excluded ignored invoices, so the real test is an
                        // instrument whose tax total and nominal analysis total are both zero; it
                        // is marked ignored, is not updated and later drops out of the status
                        // loop.
                        if (invoice.IsIgnored || (instrument.TaxAmountTotal == 0 && instrument.NominalAnalysisTotal == 0))
                        {
                            invoice.IsIgnored = true;
                            continue;
                        }

                        instrument.Update();
                        // The URN is set before the commit, which is why the cancel and exception
                        // paths clear it.
                        invoice.URN = instrument.PostingReference.URN;

                        Logger.Info(LogMessage("Item reference:" + invoice.Reference + " for account:" +
                                               invoice.AccountReference + " URN:" + invoice.URN + " saved."));
                    }

                    if (isCanceled)
                    {
                        // The filter is evaluated again, so invoices ignored for zero totals,
                        // which never received a URN, are passed over here.
                        foreach (var item in batchDTO.Children.Cast<THeader>()
                            .Where(i => i.IsValid && !i.IsIgnored))
                        {
                            item.URN = null;
                        }

                        return batchDTO;
                    }

                    transaction.Commit();

                    foreach (var invoice in batchDTO.Children.Cast<THeader>()
                        .Where(x => x.IsValid && !x.IsIgnored))
                    {
                        invoice.IsSaved = true;
                        invoice.UpdateStatus = UpdateStatusEnum.Saved;
                        // Each saved invoice is released here; DisposeBatch in the finally block
                        // then finds its references null and does nothing for it.
                        InvoiceSageObjectDisposal.DisposeItem(invoice);
                    }
                }
            }
            catch (Exception)
            {
                // Unlike the cancel path, every child is cleared without the valid or ignored
                // filter, and the exception is then rethrown unchanged.
                foreach (THeader invoice in batchDTO.Children)
                {
                    invoice.URN = null;
                }

                throw;
            }
            finally
            {
                // Runs on every exit: after validation errors, cancellation, commit or exception.
                InvoiceSageObjectDisposal.DisposeBatch((TBase)batchDTO);
            }
            return batchDTO;
        }

        public MainBusinessDTO CalculateTax(MainBusinessDTO batchDTO)
        {
            RegisterInstancesAndReset();
            try
            {
                // The result is not checked; errors stay in ErrorList, which MapMessagesInList
                // then processes.
                InternalValidate(batchDTO, ValidationMode.Calculate);
                SetIgnoredItem(batchDTO);
                MapMessagesInList(batchDTO.ErrorList);
                return batchDTO;
            }
            finally
            {
                // Calculation never keeps Sage objects; even when validation passed and
                // InternalValidate skipped disposal, they are released here.
                InvoiceSageObjectDisposal.DisposeBatch((LedgerBaseDTO)batchDTO);
            }
        }

        public abstract List<ProjectItemForBrowse> GetProjectItems(string projectCode);

        public abstract List<TraderForBrowseDTO> GetTraders();

        public List<LedgerDTO> GetAllTransactionsForAccount(TaskServiceArgs dataArgs)
        {
            // Access is checked before any read; unlike GetSelectedTransactions, this method does
            // not call RegisterInstancesAndReset.
            if (!ModuleAccessCheck.CanEnquire()) throw new Sage200AccessException("Cannot view transactions.");

            return LedgerInvoiceSDAO.GetTransactions(dataArgs);
        }

        public List<THeader> GetSelectedTransactions(ItemsGetDataArgs itemsGetDataArgs)
        {
            var dtos = new List<THeader>();
            // A null or empty code list returns before the access check, so that case never throws
            // Sage200AccessException.
            if (itemsGetDataArgs.GetTheseCodes == null ||
                !itemsGetDataArgs.GetTheseCodes.Any())
                return dtos;

            RegisterInstancesAndReset();

            if (!ModuleAccessCheck.CanEnquire())
                throw new Sage200AccessException("You cannot view transactions..");

            var counter = 1;
            // Codes are unboxed through Cast<long>, so a code boxed as another type, for example
            // an int, throws InvalidCastException.
            foreach (var urn in itemsGetDataArgs.GetTheseCodes.Cast<long>())
            {
                EventPublisher.Publish(new ShowProgressEvent($"Reading URN:{urn}. {counter} records read"));
                var dto = LedgerInvoiceSDAO.GetTransaction(urn,
                    itemsGetDataArgs.GetTransactionNominalAnalysis);
                // URNs for which the data object returns null are skipped, so the result can be
                // shorter than the code list.
                if (dto != null) dtos.Add((THeader)dto);
                counter++;
            }

            return dtos;
        }


        protected override MainBusinessDTO InternalValidate(MainBusinessDTO batchDTO, ValidationMode validationMode)
        {
            var commitTransaction = false;
            try
            {
                // A refused start event returns the batch untouched; commitTransaction is still
                // false, so the finally block disposes its Sage objects.
                if (!RaiseValidationStartEvent(CurrentModule, batchDTO)) return batchDTO;
                TradingInstrumentGroupValidator.ValidationMode = validationMode;
                // Fast validation applies only in Save mode and only when the batch does not
                // continue after errors.
                TradingInstrumentGroupValidator.FastValidate =
                    validationMode == ValidationMode.Save && !batchDTO.ContinueSaveAfterError;
                // Sage objects are preserved only for Save, where InternalSave calls Update on the
                // validated instruments.
                TradingInstrumentGroupValidator.PreserveSageObjects = validationMode == ValidationMode.Save;
                var validationPassed = TradingInstrumentGroupValidator.Validate(batchDTO);
                RaiseValidationEndEvent(CurrentModule, batchDTO);
                if (!validationPassed)
                {
                    // Failed validation still keeps the objects when the batch continues after
                    // errors and at least one invoice is valid: three invoices with one valid keep
                    // them, none valid does not.
                    if (batchDTO.ContinueSaveAfterError &&
                        batchDTO.Children.Cast<THeader>()
                            .LongCount(i => i.IsValid) > 0)
                    {
                        commitTransaction = true;
                    }
                    else
                    {
                        commitTransaction = false;
                    }
                }
                else
                {
                    commitTransaction = true;
                }

                return batchDTO;
            }
            finally
            {
                // Despite its name, commitTransaction only decides disposal; no transaction is
                // opened in this method.
                if (!commitTransaction)
                    InvoiceSageObjectDisposal.DisposeBatch((LedgerBaseDTO)batchDTO);
            }
        }

       
    }

    /// <summary>
    /// Releases the Sage-side resources held by invoice DTOs and nulls each reference, so a second
    /// call on the same item does nothing.
    /// </summary>
    public static class InvoiceSageObjectDisposal
    {
        public static void DisposeBatch(LedgerBaseDTO ledgerBase)
        {
            // Every child is cast to LedgerDTO and disposed, whether or not it is valid or
            // ignored.
            foreach (LedgerDTO invoice in ledgerBase.Children)
            {
                DisposeItem(invoice);
            }
        }

        public static void DisposeItem(LedgerDTO item)
        {
            if (item.SageObject != null)
            {
                // DefaultTaxSet is cleared whenever the instrument is released.
                item.DefaultTaxSet = false;
                ((TradingNotificationInstrument)item.SageObject).Dispose();
                item.SageObject = null;
            }

            if (item.ProjectCoordinator != null)
            {
                ((IDisposable)item.ProjectCoordinator).Dispose();
                item.ProjectCoordinator = null;
            }

            var lines = ((BusinessDTO)item).Children;
            // A null or empty line list ends the method after the header objects have been
            // released.
            if (lines == null || lines.Count <= 0) return;

            foreach (LedgerDetailDTO line in lines)
            {
                if (line.SageObject == null) continue;

                // Each line's SageObject holds a List<object>; every entry is disposed before the
                // reference is cleared.
                foreach (var so in (List<object>)line.SageObject)
                {
                    ((IDisposable)so).Dispose();
                }

                line.SageObject = null;
            }
        }
    }
}
