using System;
using System.Collections.Generic;
using System.Linq;
using Prilelia.API.Common.Licence;
using Prilelia.DTO.Base;
using Prilelia.DTO.Base.Core;
using Prilelia.DTO.Base.Enums;
using Prilelia.Sage200.CBReceipts.Server.Validation;
using Prilelia.Sage200.Finance.Server.Types;
using Prilelia.Sage200.Finance.Server.Types.CashBook.CBReceipts;
using Prilelia.Sage200.Finance.Types.CashBook;
using Prilelia.Sage200.Types;
using Sage.Accounting;
using Sage.Accounting.CashBook;
using Sage.Accounting.ProjectCosting;
using Sage.ObjectStore;

namespace Prilelia.Sage200.CBReceipts.Server
{
    /// <summary>
    /// Cash book receipts. Each entry of a batch becomes a bank receipt, built by the validators;
    /// a save posts them all in one transaction and reads back their cheque numbers, URNs and the
    /// values they work out, and a calculation returns those values without posting them.
    /// Payments derive from this class.
    /// </summary>
    public class CBReceiptsServerAPI : CashBookServerAPI, ICBReceiptsAPI
    {
        private readonly CBReceiptsListValidatorGroup.Factory _validatorGroupFactory;

        public CBReceiptsServerAPI(ICBServiceAggregate cbServiceAggregate, IPrintingService printingService = null)
            : base(cbServiceAggregate, printingService)
        {
            _validatorGroupFactory = cbServiceAggregate.CBReceiptsValidatorGroupFactory;
        }

        /// <summary>
        /// The kind of entry, as progress messages and the log name it.
        /// </summary>
        protected virtual string CashBookType => "Cash Book Receipt";

        public override BankEntryTypeEnum ModuleType => BankEntryTypeEnum.Receipt;

        protected override ModuleTypeEnum CurrentModule =>
            ModuleType == BankEntryTypeEnum.Payment ? ModuleTypeEnum.CBPayments : ModuleTypeEnum.CBReceipts;

        protected override LicenceService LicenceServiceFactory()
        {
            return InternalLicenceServiceFactory<CBReceiptsExLicence, CBReceiptsLicence>();
        }

        public override List<ProjectItemForBrowse> GetProjectItems(string projectCode, bool asCostOrRevenue)
        {
            RegisterInstancesAndReset();
            return ProjectItemSDAO.GetProjectItems(projectCode, PCIntegrationOptionTypeEnum.CashBook, asCostOrRevenue);
        }

        /// <summary>
        /// Nothing is posted unless every entry is valid; the entries are posted in one
        /// transaction, so an exception posts none of them.
        /// </summary>
        public override MainBusinessDTO InternalSave(MainBusinessDTO businessDto)
        {
            try
            {
                if (!Validate(businessDto, ValidationMode.Save))
                    return businessDto;

                var entries = businessDto.Children.Cast<CBCommonDTO>().Where(e => !e.IsIgnored).ToList();
                using (var transaction = new PersistentObjectTransaction())
                {
                    foreach (var entry in entries)
                    {
                        if (!RaiseSaveStartEvent(CurrentModule, entry))
                            return businessDto;

                        EventPublisher.Publish(new ShowProgressEvent($"Saving {CashBookType} {entry.ChequeNo}"));
                        var instrument = (BankSettlementJournalInstrument)entry.SageObject;
                        instrument.Update();
                        entry.ChequeNo = instrument.InstrumentNo;
                        entry.URN = instrument.PostingReference.URN;
                        CopyCalculatedValues(entry, instrument);
                        Logger.Info(LogMessage($"{CashBookType} {entry.ChequeNo} for bank {entry.BankReference} URN:{entry.URN} saved."));
                    }

                    RaiseSaveEndEvent(CurrentModule, businessDto);
                    transaction.Commit();
                }

                foreach (var entry in entries)
                {
                    entry.IsSaved = true;
                    entry.UpdateStatus = UpdateStatusEnum.Saved;
                }

                return businessDto;
            }
            finally
            {
                DisposeSageObjects(businessDto);
            }
        }

        protected override MainBusinessDTO InternalValidate(MainBusinessDTO batchDTO, ValidationMode validationMode)
        {
            try
            {
                Validate(batchDTO, validationMode);
                return batchDTO;
            }
            finally
            {
                DisposeSageObjects(batchDTO);
            }
        }

        /// <summary>
        /// Validates the batch without posting it and returns it with the values its entries work
        /// out: each line's goods, tax and gross, and each entry's goods, tax, cheque amount,
        /// cheque currency and exchange rates.
        /// </summary>
        public override IMainBusinessObject CalculatePrices(MainBusinessDTO batchDTO)
        {
            RegisterInstancesAndReset();
            try
            {
                if (Validate(batchDTO, ValidationMode.Calculate))
                {
                    foreach (var entry in batchDTO.Children.Cast<CBCommonDTO>().Where(e => !e.IsIgnored))
                    {
                        CopyCalculatedValues(entry, (BankSettlementJournalInstrument)entry.SageObject);
                    }
                }

                MapMessagesInList(batchDTO.ErrorList);
                return batchDTO;
            }
            finally
            {
                DisposeSageObjects(batchDTO);
            }
        }

        private bool Validate(MainBusinessDTO batchDTO, ValidationMode validationMode)
        {
            RegisterInstancesAndReset();
            if (batchDTO.Children.Count == 0)
                throw new Exception($"No {CashBookType} found.");

            if (!RaiseValidationStartEvent(CurrentModule, batchDTO))
                return false;

            var validatorGroup = _validatorGroupFactory(validationMode);
            validatorGroup.ValidationMode = validationMode;
            var isValid = validatorGroup.Validate(batchDTO);
            RaiseValidationEndEvent(CurrentModule, batchDTO);
            return isValid;
        }

        private static void CopyCalculatedValues(CBCommonDTO entry, BankSettlementJournalInstrument instrument)
        {
            var lines = entry.Children.Cast<CBReceiptDetailDTO>().Where(l => !l.IsIgnored).ToList();
            if (instrument.IsBankCurrencyTheBaseCurrency)
            {
                // In base currency the lines carry the tax.
                entry.GoodsAmount = lines.Sum(l => l.GoodsAmount ?? (l.GrossAmount ?? 0) - (l.TaxAmount ?? 0));
                entry.TaxAmount = lines.Sum(l => l.TaxAmount ?? 0);
            }

            entry.ChequeAmount = instrument.ChequeValue;
            entry.ChequeCurrency = (instrument.ChequeCurrency ?? instrument.BankCurrency)?.Name;
            entry.ExchangeRate = entry.ExchangeRate ?? instrument.ChequeToAccountCurrencyRate.ExchangeRate;
            entry.ExchangeRateBankToBaseCurrency = entry.ExchangeRateBankToBaseCurrency ?? instrument.BankChequeToBaseCurrencyRate.ExchangeRate;
        }

        /// <summary>
        /// Releases the receipts and line items the validators built and clears them from the
        /// DTOs, so calling this twice does nothing.
        /// </summary>
        private static void DisposeSageObjects(MainBusinessDTO batchDTO)
        {
            foreach (CBCommonDTO entry in batchDTO.Children)
            {
                foreach (CBReceiptDetailDTO line in entry.Children)
                {
                    (line.SageObject as IDisposable)?.Dispose();
                    line.SageObject = null;
                }

                (entry.SageObject as IDisposable)?.Dispose();
                entry.SageObject = null;
            }
        }
    }
}
