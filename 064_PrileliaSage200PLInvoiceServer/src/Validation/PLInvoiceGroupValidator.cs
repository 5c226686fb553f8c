/*
 * Wires the purchase ledger invoice into the generic trading-instrument validation by supplying
 * five validator groups: details, final, per-item, project analysis and tax analysis. Each group
 * property resolves its concrete group from InstancesManager under a fixed name on first read,
 * caches it in a field, and returns the cached one afterwards. The setters let a caller replace
 * any group, and a later read returns that replacement. If a setter assigns null, the next read
 * resolves the named group again.
 */
using Prilelia.Sage200.Finance.Server.Validation;
using Prilelia.Sage200.Finance.Server.Types;
using Prilelia.Sage200.Server.Validation;
using Prilelia.Sage200.Server;
using Prilelia.Sage200.Server.Types.Interfaces;

namespace Prilelia.Sage200.PLInvoice.Server.Validation
{
    /// <summary>
    /// The generic argument PLInvoiceDTO ties the base validator to the purchase ledger invoice
    /// data object.
    /// </summary>
    public class PLInvoiceGroupValidator : TradingInstrumentGroupValidator <PLInvoiceDTO>
    {
        /// <summary>
        /// All backing fields start null, so nothing is resolved until a getter is first read.
        /// </summary>
        private DTOValidatorGroup _tradingInstrumentDetailsGroupValidator = null, _tradingInstrumentFinalGroupValidator = null, _tradingInstrumentGroupValidator = null;
        private DTOValidatorGroup _projectAnalysisGroupValidator = null, _taxAnalysisGroupValidator = null;

        /// <summary>
        /// Detail
        /// </summary>
        override protected DTOValidatorGroup TradingInstrumentDetailsGroupValidator
        {
            get
            {
                if (_tradingInstrumentDetailsGroupValidator == null)
                {
                    _tradingInstrumentDetailsGroupValidator = InstancesManager.Resolve<PLInvoiceDetailsValidatorGroup>("TradingInstrumentDetailsGroupValidator");
                }

                return _tradingInstrumentDetailsGroupValidator;

            }
            set
            {
                _tradingInstrumentDetailsGroupValidator = value;
            }
        }

        /// <summary>
        /// Final
        /// </summary>
        override protected DTOValidatorGroup TradingInstrumentFinalGroupValidator
        {
            get
            {
                if (_tradingInstrumentFinalGroupValidator == null)
                {
                    // The final group is PLInvoiceFinalValidatorGroup, whose only member is a
                    // PLInvoiceFinalValidator.
                    _tradingInstrumentFinalGroupValidator = InstancesManager.Resolve<PLInvoiceFinalValidatorGroup>("TradingInstrumentFinalGroupValidator");
                }

                return _tradingInstrumentFinalGroupValidator;

            }
            set
            {
                _tradingInstrumentFinalGroupValidator = value;
            }
        }


        /// <summary>
        /// LedgerInvoice|Credit|Sales|Purchase
        /// </summary>
        override protected DTOValidatorGroup TradingInstrumentsGroupValidator
        {
            get
            {

                if (_tradingInstrumentGroupValidator == null)
                {
                    // The per-item group is PLInvoiceItemValidatorGroup, which holds both the
                    // invoice check and the purchase ledger duplicate-invoice check.
                    _tradingInstrumentGroupValidator = InstancesManager.Resolve<PLInvoiceItemValidatorGroup>("TradingInstrumentsGroupValidator");
                }

                return _tradingInstrumentGroupValidator;
            }

            set
            {
                _tradingInstrumentGroupValidator = value;
            }
        }

        /// <summary>
        /// Project Analysis
        /// </summary>
        override protected DTOValidatorGroup ProjectAnalysisGroupValidator
        {
            get
            {

                if (_projectAnalysisGroupValidator == null)
                {
                    // The resolution name is ProjectAnalysisValidatorGroup, which is worded
                    // differently from this property's name, so a search for the property name
                    // will not find the registration.
                    _projectAnalysisGroupValidator = InstancesManager.Resolve<PLProjectAnalysisValidatorGroup>("ProjectAnalysisValidatorGroup");
                }

                return _projectAnalysisGroupValidator;

            }

            set
            {
                _projectAnalysisGroupValidator = value;
            }
        }


        /// <summary>
        /// TaxAnalyis
        /// </summary>
        override protected DTOValidatorGroup TaxAnalysisGroupValidator
        {
            get
            {
                if (_taxAnalysisGroupValidator == null)
                {
                    // As with project analysis, the resolution name TaxAnalysisValidatorGroup does
                    // not match the property name TaxAnalysisGroupValidator.
                    _taxAnalysisGroupValidator = InstancesManager.Resolve<PLTaxAnalysisValidatorGroup>("TaxAnalysisValidatorGroup");
                }

                return _taxAnalysisGroupValidator;

            }
            set
            {
                _taxAnalysisGroupValidator = value;
            }
        }


    }
}
