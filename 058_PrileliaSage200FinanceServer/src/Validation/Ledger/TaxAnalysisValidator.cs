/*
 * Checks one ledger detail line and adds its amounts into a tax analysis item of the Sage
 * notification instrument held on the parent ledger DTO. Lines with no amount and no tax are
 * skipped. For the rest, the tax code is filled from the trader's default and checked, an existing
 * or new analysis item is chosen, and goods, discount and tax are added to it; tax discount is
 * added only on Sage versions above 17. The parent's DefaultTaxSet flag is shared across lines, so
 * the instrument's first analysis item is claimed only once.
 */
namespace Prilelia.Sage200.Finance.Server.Validation.Ledger
{
    using Prilelia.Sage200.Finance.Server.Types;
    using Prilelia.Sage200.Server.Validation;
    using Prilelia.DTO.Base.Interfaces;
    using Prilelia.Sage200.Server.Types.Interfaces;
    using Prilelia.Sage200.Server.Utility;
    using Sage.Accounting.TaxModule;
    using Sage.Accounting.TradeLedger;
    using System;
    using System.Collections.Generic;

    public class TaxAnalysisValidator : DTOValidatorBase<LedgerDetailDTO>
    {
        private ITaxCodesAndTypesSDAO _taxSDAO;
        private ISageVersionProvider _sageVersionProvider;
        private ICacheManager _cacheManager;

        /// <summary>
        /// All three dependencies are required; a null one throws ArgumentNullException naming it.
        /// </summary>
        public TaxAnalysisValidator(ITaxCodesAndTypesSDAO taxSDAO, ISageVersionProvider sageVersionProvider, ICacheManager cacheManager)
        {
            if (taxSDAO == null) throw new ArgumentNullException("taxSDAO");
            if (sageVersionProvider == null) throw new ArgumentNullException("sageVersionProvider");
            if (cacheManager == null) throw new ArgumentNullException("cacheManager");

            this._taxSDAO = taxSDAO;
            this._sageVersionProvider = sageVersionProvider;
            this._cacheManager = cacheManager;
        }

        protected override bool InternalValidate(LedgerDetailDTO objectToValidate)
        {
            var result = true;
            if (CanIgnoreLine(objectToValidate))
            {
                return true;
            }

            TradingNotificationInstrument tradingNotificationInstrument = 
                (TradingNotificationInstrument)objectToValidate.LedgerDTO.SageObject;

            if (!ValidateTaxCodeData(objectToValidate, tradingNotificationInstrument))
            {
                return false;
            }

            if (!PopulateTaxAnalysis(tradingNotificationInstrument, objectToValidate, objectToValidate.LedgerDTO))
            {
                result = false;
            }

            return result;
        }

        /// <summary>
        /// A line is skipped only when both amount and tax value are missing or zero; a line with
        /// only tax or only an amount is processed.
        /// </summary>
        private bool CanIgnoreLine(LedgerDetailDTO line)
        {
            //if there is no amount and there is no tax
            if ((!line.Amount.HasValue || line.Amount.Value == 
                (decimal)0))
            {
                if (!line.TaxValue.HasValue || line.TaxValue.Value == 
                    (decimal)0)
                {
                    return true;
                }
            }
            return false;
        }

        private bool PopulateTaxAnalysis(TradingNotificationInstrument tradingNotificationInstrument, LedgerDetailDTO ledgerDetailDTO, LedgerDTO ledgerDTO)
        {
            // True whenever the line has a non-blank tax code, which after ValidateTaxCodeData
            // includes one copied from the trader's default.
            var defaultTaxSpecified = !string.IsNullOrWhiteSpace(ledgerDetailDTO.TaxCode);
            var taxAnalysisItem = GetTaxAnalysisItem(tradingNotificationInstrument, ledgerDTO, ledgerDetailDTO);
            if (taxAnalysisItem == null)
            {
                return false;
            }

            // Above version 17 the flag follows whether tax or a nonzero tax discount was
            // supplied. At 17 and below it follows whether a tax code or tax value was supplied.
            // The flag stays set while amounts are added and is cleared at the end.
            if (this._sageVersionProvider.SageVersion > 17)
                taxAnalysisItem.CalculationFlag = ledgerDetailDTO.TaxValue.HasValue ||
                                                  (ledgerDetailDTO.TaxDiscountAmount.HasValue &&
                                                   ledgerDetailDTO.TaxDiscountAmount.Value != decimal.Zero);
            else
                taxAnalysisItem.CalculationFlag = defaultTaxSpecified || ledgerDetailDTO.TaxValue.HasValue;

            // Values are added rather than assigned, so a reused item builds up: goods of 50 plus
            // a line of 100 gives 150.
            if (ledgerDetailDTO.Amount.HasValue)
            {
                taxAnalysisItem.Goods += ledgerDetailDTO.Amount.Value;
            }

            if (ledgerDetailDTO.DiscountValue.HasValue)
            {
                taxAnalysisItem.DiscountAmount += ledgerDetailDTO.DiscountValue.Value;
            }

            if (ledgerDetailDTO.TaxValue.HasValue)
            {
                taxAnalysisItem.TaxAmount += ledgerDetailDTO.TaxValue.Value;
            }

            if (this._sageVersionProvider.SageVersion > 17 && !this.PopulateTaxDiscount(ledgerDetailDTO, taxAnalysisItem))
            {
                return false;
            }

            taxAnalysisItem.CalculationFlag = false;

            return true;
        }

        private TaxAnalysisItem GetTaxAnalysisItem(TradingNotificationInstrument tradingNotificationInstrument, 
            LedgerDTO ledgerDto, LedgerDetailDTO ledgerDetailDto)
        {
            var taxAnalysisItem = null as TaxAnalysisItem;
            var found = false;
            var taxCodeName = ledgerDetailDto.TaxCode;
            // Only a line without a tax code searches existing items, for one using the trader's
            // default code; a line with a code always takes a claimed or new item.
            if (string.IsNullOrEmpty(taxCodeName))
            {
                taxCodeName = tradingNotificationInstrument.Trader.DefaultTaxCode.Name;

                foreach (TaxAnalysisItem taxAnalysis in tradingNotificationInstrument.TaxAnalysisItems)
                {
                    if ((taxAnalysis.TaxCode.Name ?? "") == (taxCodeName ?? ""))
                    {
                        taxAnalysisItem = taxAnalysis;
                        found = true;
                        break;
                    }
                }
            }

            if (taxAnalysisItem == null)
            {
                TaxCode taxCode = _taxSDAO.GetTaxCode(taxCodeName, this._cacheManager);
                if (taxCode == null)
                {
                    this.AddMessage("InvalidTaxCode", taxCodeName);
                    return null;
                }

                // The first line of the ledger that needs an item claims the instrument's first
                // analysis item, and after that each such line adds a new one. This assumes the
                // instrument already holds at least one analysis item.
                if (!ledgerDto.DefaultTaxSet)
                {
                    taxAnalysisItem = tradingNotificationInstrument.TaxAnalysisItems[0];
                    ledgerDto.DefaultTaxSet = true;
                }
                else
                {
                    taxAnalysisItem = (TaxAnalysisItem)tradingNotificationInstrument.TaxAnalysisItems.AddNew();
                }

                // A claimed or added item starts from zero goods and tax. The tax discount field
                // is zeroed only above version 17, where it is later used, and the discount only
                // when the line has one.
                taxAnalysisItem.TaxCode = taxCode;
                taxAnalysisItem.Goods = 0;
                if (this._sageVersionProvider.SageVersion > 17)
                {
                    taxAnalysisItem.Fields["TaxDiscountAmount"].Value = 0;
                }
                if (ledgerDetailDto.DiscountValue.HasValue)
                {
                    taxAnalysisItem.DiscountAmount = 0;
                }
                taxAnalysisItem.TaxAmount = 0;
            }

            if (ledgerDetailDto.SageObject == null)
            {
                ledgerDetailDto.SageObject = new List<Object>();
            }
            // An item found among existing ones is not recorded again; claimed and new items go
            // into the detail's SageObject list, which is created on first use.
            if (!found)
            {
                ((List<Object>)ledgerDetailDto.SageObject).Add(taxAnalysisItem);
            }
            return taxAnalysisItem;
        }

        private bool ValidateTaxCodeData(LedgerDetailDTO ledgerDetailDto, TradingNotificationInstrument tradingNotificationInstrument)
        {
            if (string.IsNullOrWhiteSpace(ledgerDetailDto.TaxCode))
            {
                ledgerDetailDto.TaxCode = tradingNotificationInstrument.Trader.DefaultTaxCode.Name;
            }

            // The code can still be empty if the trader's default name is empty, and that fails
            // only when a nonzero tax value is given.
            if (string.IsNullOrEmpty(ledgerDetailDto.TaxCode) && ledgerDetailDto.TaxValue.HasValue)
            {
                if(ledgerDetailDto.TaxValue.Value != 0)
                {
                    this.AddMessage("TaxCodeRequired", (System.Linq.Expressions.Expression<Func<LedgerDetailDTO, object>>)null);
                    return false;
                }
            }

            return true;
        }

        private bool PopulateTaxDiscount(LedgerDetailDTO detailDto, TaxAnalysisItem instrument)
        {
            if (detailDto.TaxDiscountAmount.HasValue)
            {
                // A line's tax discount is refused when the ledger is marked settled immediately;
                // an unset flag allows it.
                if (detailDto.LedgerDTO.IsSettledImmediately.HasValue)
                {
                    if (detailDto.LedgerDTO.IsSettledImmediately.Value)
                    {
                        base.AddMessage("SettledImmediatelyWithDetailTaxDiscount", (System.Linq.Expressions.Expression<Func<Prilelia.Sage200.Finance.Server.Types.LedgerDetailDTO, object>>)null);
                        return false;
                    }
                }

                // The field is read as a decimal and increased, so lines sharing an item sum their
                // tax discounts.
                instrument.Fields["TaxDiscountAmount"].Value =
                    Convert.ToDecimal(instrument.Fields["TaxDiscountAmount"].Value) + detailDto.TaxDiscountAmount.Value;
            }

            return true;
        }
    }
}
