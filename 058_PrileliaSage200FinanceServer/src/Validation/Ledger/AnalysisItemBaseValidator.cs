/*
 * Provides shared checks for the analysis lines of a ledger detail DTO. Subclasses call these
 * checks during their own validation. It first normalises the nominal account fields. It then
 * resolves them to a nominal specification through the nominal account lookup and the cache
 * manager. Lines with no amount and no tax can be skipped, and a missing tax code is filled from
 * the trader's default. Each line is classed as project, nominal, tax or none. Failures are
 * reported through AddMessage, and the caller decides from the return value whether to go on.
 */
using System;
using Prilelia.DTO.Base.Interfaces;
using Prilelia.Sage200.Finance.Server.NominalLedger;
using Prilelia.Sage200.Finance.Server.Types;
using Prilelia.Sage200.Server.Validation;
using Sage.Accounting.Common;
using Sage.Accounting.TradeLedger;

namespace Prilelia.Sage200.Finance.Server.Validation.Ledger
{
    public abstract class AnalysisItemBaseValidator : DTOValidatorBase<LedgerDetailDTO>
    {
        private INominalAccountSDAO _nominalAccountSDAO;
        private ICacheManager _cacheManager;

        protected AnalysisItemBaseValidator(INominalAccountSDAO nominalAccountSDAO,
            ICacheManager cacheManager)
        {
            // Both dependencies are required up front, because SetNominalSpecification uses them
            // without further null checks.
            if (nominalAccountSDAO == null)
            {
                throw new ArgumentNullException("nominalAccountSDAO");
            }

            if (cacheManager == null)
            {
                throw new ArgumentNullException("cacheManager");
            }

            this._nominalAccountSDAO = nominalAccountSDAO;
            this._cacheManager = cacheManager;
        }

        #region Abstract/Virtual properties/methods

        protected abstract bool AllowAdditionalTransAnalysis();

        protected virtual string NarrativePrefix
        {
            get { return string.Empty; }
        }

        #endregion

        /// <summary>
        /// Returns null after adding a message when the account reference is blank or the code is
        /// unknown, so callers must check for null before using the result.
        /// </summary>
        protected NominalSpecification SetNominalSpecification(LedgerDetailDTO ledgerDetailDTO)
        {
            // Normalising first turns a whitespace-only reference into empty, so the emptiness
            // check below also catches "   ".
            SetDefaultValueOfNominalAccount(ledgerDetailDTO);

            if (string.IsNullOrEmpty(ledgerDetailDTO.NominalAccountDTO.AccountReference))
            {
                AddMessage("NominalAccountReferenceRequired", (string)null);
                return null;
            }

            var nominalCodeDTO = new NominalCodeDTO(ledgerDetailDTO.NominalAccountDTO.AccountReference,
                ledgerDetailDTO.NominalAccountDTO.CostCentre, ledgerDetailDTO.NominalAccountDTO.Department);

            // Cost centre and department are passed as empty strings, never null, because they
            // were defaulted above.
            NominalSpecification nominalSpecification = _nominalAccountSDAO.GetNominalSpecification(nominalCodeDTO, _cacheManager);

            if (nominalSpecification == null)
            {
                AddMessage("InvalidNominalCode", new[] { ledgerDetailDTO.NominalAccountDTO.AccountReference,
                    ledgerDetailDTO.NominalAccountDTO.CostCentre, ledgerDetailDTO.NominalAccountDTO.Department });

                return null;
            }

            return nominalSpecification;
        }

        /// <summary>
        /// Changes the DTO in place. Only the reference is cleared when whitespace; a cost centre
        /// or department of "  " is kept as it is.
        /// </summary>
        protected void SetDefaultValueOfNominalAccount(LedgerDetailDTO ledgerDetailDto)
        {
            if (string.IsNullOrWhiteSpace(ledgerDetailDto.NominalAccountDTO.AccountReference))
            {
                ledgerDetailDto.NominalAccountDTO.AccountReference = string.Empty;
            }

            if (ledgerDetailDto.NominalAccountDTO.CostCentre == null)
            {
                ledgerDetailDto.NominalAccountDTO.CostCentre = string.Empty;
            }

            if (ledgerDetailDto.NominalAccountDTO.Department == null)
            {
                ledgerDetailDto.NominalAccountDTO.Department = string.Empty;
            }
        }

        /// <summary>
        /// A line is skipped only when both values are missing or zero. For example, Amount null
        /// with TaxValue 0 gives true, while Amount 0 with TaxValue 5 gives false.
        /// </summary>
        protected bool CanIgnoreLine(LedgerDetailDTO line)
        {
            if (!line.Amount.HasValue || line.Amount.Value == decimal.Zero)
            {
                if (!line.TaxValue.HasValue || line.TaxValue.Value == decimal.Zero)
                {
                    return true;
                }
            }

            return false;
        }

        protected bool ValidateTaxCodeData(LedgerDetailDTO ledgerDetailDto, TradingNotificationInstrument tradingNotificationInstrument)
        {
            // When the ledger has no default tax set and the line has no code, the trader's
            // default tax code is written onto the line. The method then returns at once, without
            // checking the tax value.
            if (!ledgerDetailDto.LedgerDTO.DefaultTaxSet && string.IsNullOrWhiteSpace(ledgerDetailDto.TaxCode))
            {
                ledgerDetailDto.TaxCode = tradingNotificationInstrument.Trader.DefaultTaxCode.Name;
                return true;
            }

            if (string.IsNullOrEmpty(ledgerDetailDto.TaxCode))
            {
                // An empty code is an error only if a non-zero tax value is given. A zero or
                // missing tax value passes.
                if (ledgerDetailDto.TaxValue.HasValue && ledgerDetailDto.TaxValue.Value != decimal.Zero)
                {
                    AddMessage("TaxCodeRequired", (string)null);
                    return false;
                }
            }

            return true;
        }

        #region Analysis type methods
        /// <summary>
        /// The checks run in order of precedence, so the first match wins. A project code alone, or
        /// a nominal reference plus a project item, gives Project. A project item with no nominal
        /// reference drops through to the Tax or None checks.
        /// </summary>
        internal static LineType FindLineType(LedgerDetailDTO ledgerDetailDTO)
        {
            if ((!string.IsNullOrEmpty(ledgerDetailDTO.NominalAccountDTO.AccountReference) &&
                !string.IsNullOrWhiteSpace(ledgerDetailDTO.ProjectAccountingDTO.ProjectItem)) ||
                !string.IsNullOrWhiteSpace(ledgerDetailDTO.ProjectAccountingDTO.ProjectCode))
            {
                return LineType.Project;
            }

            if (!string.IsNullOrEmpty(ledgerDetailDTO.NominalAccountDTO.AccountReference))
            {
                return LineType.Nominal;
            }

            if (!string.IsNullOrWhiteSpace(ledgerDetailDTO.TaxCode))
            {
                return LineType.Tax;
            }

            return LineType.None;
        }

        #endregion
    }
}
