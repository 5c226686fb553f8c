/*
 * Assembles sales invoice validation out of five sub-groups: items, details, final checks, project
 * analysis and tax analysis. Each property resolves its group from InstancesManager by a role key
 * the first time it is read, then caches it in a field. Each setter replaces the cached group, so
 * a different group can be put in before validation runs. If a field is set to null, the next read
 * resolves the group again. Each sub-group holds its own list of individual validators.
 */
using Prilelia.Sage200.Finance.Server.Types;
using Prilelia.Sage200.Finance.Server.Types.SalesInvoice;
using Prilelia.Sage200.Server.Validation;
using Prilelia.Sage200.Server;
using Prilelia.Sage200.Finance.Server.Validation;


namespace Prilelia.Sage200.SLInvoices.Server.Validation
{
    public class SalesInvoiceGroupValidator : TradingInstrumentGroupValidator<SalesInvoiceDTO>
    {
        public SalesInvoiceGroupValidator() { }

        /// <summary>
        /// Resolved under the role key TradingInstrumentDetailsGroupValidator, not the class name.
        /// Changing the key changes which registration is used.
        /// </summary>
        protected override DTOValidatorGroup TradingInstrumentDetailsGroupValidator
        {
            get
            {
                if (_tradingInstrumentDetailsGroupValidator == null)
                {
                    _tradingInstrumentDetailsGroupValidator = InstancesManager.Resolve<SalesInvoiceDetailsValidatorGroup>("TradingInstrumentDetailsGroupValidator");
                }
                return _tradingInstrumentDetailsGroupValidator;
            }
            // Assigning here replaces the cached details group. Assigning null makes the getter
            // resolve it again.
            set
            {
                _tradingInstrumentDetailsGroupValidator = value;
            }
        }


        /// <summary>
        /// Gives the final whole-invoice checks, resolved under the key
        /// TradingInstrumentFinalGroupValidator.
        /// </summary>
        protected override DTOValidatorGroup TradingInstrumentFinalGroupValidator
        {
            get
            {
                if (_tradingInstrumentFinalGroupValidator == null)
                {
                    _tradingInstrumentFinalGroupValidator = InstancesManager.Resolve<SalesInvoiceFinalValidatorGroup>("TradingInstrumentFinalGroupValidator");
                }
                return _tradingInstrumentFinalGroupValidator;
            }
            set
            {
                _tradingInstrumentFinalGroupValidator = value;
            }
        }

        /// <summary>
        /// Supplies the item-level group, which holds the invoice validator and the duplicate
        /// check. It is cached in _tradingInstrumentGroupValidator, a field name without the
        /// plural.
        /// </summary>
        protected override DTOValidatorGroup TradingInstrumentsGroupValidator
        {
            get
            {
                if (_tradingInstrumentGroupValidator == null)
                {
                    _tradingInstrumentGroupValidator = InstancesManager.Resolve<SalesInvoiceItemValidatorGroup>("TradingInstrumentsGroupValidator");
                }
                return _tradingInstrumentGroupValidator;
            }
            set
            {
                _tradingInstrumentGroupValidator = value;
            }
        }


        /// <summary>
        /// The key ProjectAnalysisValidatorGroup is mapped here to the sales ledger's own
        /// project-analysis group type.
        /// </summary>
        protected override DTOValidatorGroup ProjectAnalysisGroupValidator
        {
            get
            {
                if (_projectAnalysisGroupValidator == null)
                {
                    _projectAnalysisGroupValidator = InstancesManager.Resolve<SlProjectAnalysisValidatorGroup>("ProjectAnalysisValidatorGroup");
                }
                return _projectAnalysisGroupValidator;
            }
            set
            {
                _projectAnalysisGroupValidator = value;
            }
        }


        /// <summary>
        /// Resolves the sales ledger tax-analysis group under the key TaxAnalysisValidatorGroup.
        /// The setter replaces the cached group in the same way as the other properties.
        /// </summary>
        protected override DTOValidatorGroup TaxAnalysisGroupValidator
        {
            get
            {
                if (_taxAnalysisGroupValidator == null)
                {
                    _taxAnalysisGroupValidator = InstancesManager.Resolve<SLTaxAnalysisValidatorGroup>("TaxAnalysisValidatorGroup");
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
