/*
 * Validates a ledger detail line for a trading notification instrument. For a nominal line with a
 * non-zero amount, it also builds a nominal analysis item from the line's specification,
 * transaction analysis code, narrative and amount. InternalValidate skips lines that can be
 * ignored, then PopulateNominalAnalysis creates the item and calls PopulateTransactionAnalysis.
 * The finished item is appended to the detail's SageObject list. A false result from either helper
 * makes the line fail validation.
 */
using System.Collections.Generic;
using Prilelia.DTO.Base.Interfaces;
using Prilelia.Sage200.Finance.Server.NominalLedger;
using Prilelia.Sage200.Finance.Server.Types;
using Prilelia.Sage200.Finance.Server.Validation.Ledger;
using Sage.Accounting.Common;
using Sage.Accounting.TradeLedger;
using Sage.Common.Collections.Generic;

namespace Prilelia.Sage200.Finance.Server.Validation
{
    public abstract class TradingInstrumentDetailValidator : AnalysisItemBaseValidator
    {
        protected TradingInstrumentDetailValidator(
            INominalAccountSDAO nominalAccountSDAO,
            ICacheManager cacheManager)
            : base(nominalAccountSDAO, cacheManager)
        {
        }

        /// <summary>
        /// Ignorable lines and non-nominal lines return true, so only nominal lines are checked
        /// further.
        /// </summary>
        protected override bool InternalValidate(LedgerDetailDTO objectToValidate)
        {
            var isValidated = true;

            if (CanIgnoreLine(objectToValidate))
            {
                return true;
            }

            if (FindLineType(objectToValidate) == LineType.Nominal)
            {
                // The parent LedgerDTO must hold a TradingNotificationInstrument as its
                // SageObject, or this cast throws.
                var tradingNotificationInstrument = (TradingNotificationInstrument) objectToValidate.LedgerDTO.SageObject;
                if (PopulateNominalAnalysis(tradingNotificationInstrument, objectToValidate) == false)
                {
                    {
                        isValidated = false;
                    }
                }
            }

            return isValidated;

        }

        private bool PopulateNominalAnalysis(
            TradingNotificationInstrument tradingNotificationInstrument,
            LedgerDetailDTO ledgerDetailDTO)
        {

            // A null or zero amount adds no analysis item and still counts as valid.
            if (ledgerDetailDTO.Amount.HasValue == false || ledgerDetailDTO.Amount.Value == 0)
            {
                return true;
            }

            var nominalAnalysisItem = (NominalAnalysisItem) tradingNotificationInstrument.NominalAnalysisItems.AddNew();

            // Specification validation is off while the specification is assigned and is turned
            // back on afterwards.
            nominalAnalysisItem.DoValidateNominalSpecification = false;
          
            var nominalSpecification = SetNominalSpecification(ledgerDetailDTO);
            // A null specification from SetNominalSpecification makes the line invalid.
            if (nominalSpecification == null)
            {
                return false;
            }

            nominalAnalysisItem.NominalSpecification = nominalSpecification;
            nominalAnalysisItem.DoValidateNominalSpecification = true;

            if (PopulateTransactionAnalysis(nominalAnalysisItem, ledgerDetailDTO) == false)
            { 
                return false;
            }
            
            // With no narrative, NarrativePrefix followed by the trader's reference is used
            // instead.
            if (string.IsNullOrEmpty(ledgerDetailDTO.Narrative))
            {
                nominalAnalysisItem.Narrative = NarrativePrefix + tradingNotificationInstrument.Trader.Reference;
            }
            else
            {
                nominalAnalysisItem.Narrative = ledgerDetailDTO.Narrative;
            }

            if (ledgerDetailDTO.Amount.HasValue)
            {
                nominalAnalysisItem.Amount = ledgerDetailDTO.Amount.Value;
            }

            // add to the collection of sage objects
          
            if (ledgerDetailDTO.SageObject == null)
            {
                // SageObject is created on first use; a value that is already set must be a
                // List<object>, or the cast below throws.
                ledgerDetailDTO.SageObject = new List<object>();
            }

            ((List<object>) ledgerDetailDTO.SageObject).Add(nominalAnalysisItem);
            nominalSpecification.Dispose();
            nominalSpecification = null;
            return true;
        }

        /// <summary>
        /// An empty code is accepted. A code is copied only when AllowAdditionalTransAnalysis
        /// allows it; otherwise a TransactionAnalysisCodeNotAllowed message is added and false is
        /// returned.
        /// </summary>
        protected bool PopulateTransactionAnalysis(NominalAnalysisItem nominalAnalysisItem, LedgerDetailDTO ledgerDetailDTO)
        {
            if (string.IsNullOrEmpty(ledgerDetailDTO.TransactionAnalysis))
            {
                return true;
            }

            if (AllowAdditionalTransAnalysis())
            {
                nominalAnalysisItem.TransactionAnalysisCode = ledgerDetailDTO.TransactionAnalysis;
                return true;
            }

            AddMessage("TransactionAnalysisCodeNotAllowed");
            return false;
        }

    }
}
