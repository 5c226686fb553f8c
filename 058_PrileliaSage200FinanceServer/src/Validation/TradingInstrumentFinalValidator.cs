/*
 * Finishes a trading instrument that earlier validators have populated, then copies the totals it
 * computes back onto the header and line DTOs. It rounds the tax value and fixes the tax discount,
 * has the instrument recalculate and validate itself, and then fills in any line values still
 * unset from the matching tax analysis items. It then fills empty header fields from the
 * instrument, including the exchange rate. Tax discount handling applies only when the reported
 * Sage version is above 17.
 */
using System;
using Prilelia.DTO.Base;
using Prilelia.DTO.Base.Core;
using Prilelia.Sage200.Finance.Server.Types;
using Prilelia.Sage200.Server.Types.Interfaces;
using Prilelia.Sage200.Server.Validation;
using Sage.Accounting.Common;
using Sage.Accounting.TradeLedger;
using Sage.Common.DataAccess;
using Sage.Common.Helper;

namespace Prilelia.Sage200.Finance.Server.Validation
{
    /// <summary>
    /// Validates headers of type THeader whose Children hold TDetail lines, and each line's
    /// SageObject may hold the tax analysis items that belong to it.
    /// </summary>
    public class TradingInstrumentFinalValidator<THeader, TDetail> : DTOValidatorBase<THeader>
        where THeader : LedgerDTO
        where TDetail : LedgerDetailDTO
    {
        private Sage200.Server.Types.Interfaces.ISageVersionProvider _sageVersionProvider;

        public TradingInstrumentFinalValidator(ISageVersionProvider sageVersionProvider) : base()
        {
            // The version decides later whether the tax discount fields exist, so a missing
            // provider is rejected at construction time.
            _sageVersionProvider = sageVersionProvider ?? throw new ArgumentNullException(nameof(sageVersionProvider));
        }

        protected override bool InternalValidate(THeader objectToValidate)
        {
            this.MessageParameters = new System.Collections.Generic.List<string>();

            // The header's SageObject must already hold a TradingNotificationInstrument, or this
            // cast throws.
            var tradingInstrument = (TradingNotificationInstrument)objectToValidate.SageObject;

            // The tax total is rounded to two decimal places before the values are recalculated.
            tradingInstrument.TaxValue = NumberHelper.Round(tradingInstrument.TaxAmountTotal, 2);

            if (_sageVersionProvider.SageVersion > 17)
            {
                if (objectToValidate.TaxDiscountAmount.HasValue)
                {
                    tradingInstrument.TaxDiscountValue = objectToValidate.TaxDiscountAmount.Value;
                }
                else if (objectToValidate.IsSettledImmediately == null || objectToValidate.IsSettledImmediately != true)
                {
                    // With no explicit amount and no immediate settlement, the discount is summed
                    // from the analysis items; for example, items of 0.50 and 0.30 give 0.80.
                    decimal taxDiscountAmount = 0;

                    foreach (TaxAnalysisItem analysisItem in tradingInstrument.TaxAnalysisItems)
                    {
                        taxDiscountAmount += analysisItem.TaxDiscountAmount;
                    }

                    // The instrument's value is assigned only when the sum differs from it.
                    if (taxDiscountAmount != tradingInstrument.TaxDiscountValue)
                    {
                        tradingInstrument.TaxDiscountValue = taxDiscountAmount;
                    }
                }
            }

            // Values are recalculated before Validate so that validation and the totals copied
            // below both see the updated tax and discount figures.
            tradingInstrument.ValueCoordinator.CalculateValues();
            tradingInstrument.Validate();


            if (_sageVersionProvider.SageVersion > 17)

            {
                PopulateExtraValues(objectToValidate, tradingInstrument);
            }

            // Lines whose SageObject is not a non-empty List<object> are skipped, and only
            // TaxAnalysisItem entries are used.
            foreach (TDetail item in (BusinessListBase<TDetail>)objectToValidate.Children)
            {
                System.Collections.Generic.List<object> sageObjects = item.SageObject as System.Collections.Generic.List<object>;

                if (sageObjects is null) continue;
                else if (sageObjects.Count == 0) continue;

                foreach (var so in sageObjects)
                {
                    if (so is TaxAnalysisItem analysisItem)
                    {
                        // Values already supplied on the line win; only unset ones are taken from
                        // the analysis item.
                        if (!item.TaxValue.HasValue) item.TaxValue = analysisItem.TaxAmount;
                        if (!item.DiscountValue.HasValue) item.DiscountValue = analysisItem.DiscountAmount;
                        // Tax code and rate are filled together, and only when the code is blank,
                        // so a supplied code keeps its own rate.
                        if (string.IsNullOrWhiteSpace(item.TaxCode))
                        {
                            item.TaxCode = analysisItem.TaxCode.Name;
                            item.TaxRate = analysisItem.TaxCode.Rate.ToString();
                        }

                        if (_sageVersionProvider.SageVersion > 17)
                        {
                            PopulateExtraValuesForDetails(item, analysisItem);
                        }
                    }
                }
            }


            // These four totals always overwrite the DTO, while the fields below are filled only
            // when empty.
            objectToValidate.GrossValue = tradingInstrument.GrossValue;
            objectToValidate.TaxAnalysisTotal = tradingInstrument.TaxAmountTotal;
            objectToValidate.NominalAnalysisTotal = tradingInstrument.NominalAnalysisTotal;
            objectToValidate.TaxDiscountAmount = tradingInstrument.EarlySettlementTaxDiscountTotal;

            if (! objectToValidate.TaxValue.HasValue) objectToValidate.TaxValue = tradingInstrument.TaxValue;
            if (! objectToValidate.GoodsValue.HasValue) objectToValidate.GoodsValue = tradingInstrument.NetValue;
            if (objectToValidate.Discount == null) objectToValidate.Discount = tradingInstrument.DiscountValue.ToString();
            if (!objectToValidate.DiscountDays.HasValue) objectToValidate.DiscountDays = tradingInstrument.DiscountDays;

            //this is job of the ExchangeRateFlatValidator, but if not previously set, do it here.
            if (!objectToValidate.ExchangeRate.HasValue)
            {
                // A base-currency account takes the To rate and any other account takes the From
                // rate.
                if (tradingInstrument.Trader.TradingAccount.Currency.ThisIsBaseCurrency)
                {
                    objectToValidate.ExchangeRate = tradingInstrument.CurrencyCoordinator.DefinedCurrencyToRate;
                }
                else
                {
                    objectToValidate.ExchangeRate = tradingInstrument.CurrencyCoordinator.DefinedCurrencyFromRate;
                }
            }

            return true;
        }

        private void PopulateExtraValues(LedgerDTO dto, TradingNotificationInstrument tradingInstrument)
        {
            if (!dto.TaxDiscountAmount.HasValue)
            {
                dto.TaxDiscountAmount = tradingInstrument.Fields["TaxDiscountValue"].GetDecimal();
            }

            // Net payable after early settlement: for example, gross 120, discount 5 and tax
            // discount 1 give 114.
            dto.DiscountedInvoiceTotal = tradingInstrument.GrossValue - tradingInstrument.DiscountValue - tradingInstrument.Fields["TaxDiscountValue"].GetDecimal();
        }

        private void PopulateExtraValuesForDetails(LedgerDetailDTO dto, TaxAnalysisItem taxAnalysisItem)
        {
            if (!dto.TaxDiscountAmount.HasValue)
            {
                dto.TaxDiscountAmount = taxAnalysisItem.Fields["TaxDiscountAmount"].GetDecimal();
            }
        }
    }
}
