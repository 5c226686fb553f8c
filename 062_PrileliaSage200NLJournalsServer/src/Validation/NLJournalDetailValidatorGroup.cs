/*
 * Groups two validators, the nominal transaction analysis check and the tax code and tax type
 * check. The constructor requires both and throws ArgumentNullException for either being null, and
 * the list of members is built lazily.
 */
using System;
using System.Collections.Generic;
using Prilelia.API.Common.Validation;
using Prilelia.Sage200.Server.Validation;

namespace Prilelia.Sage200.NLJournals.Server.Validation
{
    public class NLJournalDetailValidatorGroup : S200DTOValidatorGroup
    {
        private List<IDTOValidator> _validators;
        private readonly TaxCodeAndTaxTypeValidator _taxCodeAndTaxTypeValidator;
        private readonly NominalTransactionAnalysisValidator _nominalTransactionAnalysisValidator;

        public NLJournalDetailValidatorGroup(
            TaxCodeAndTaxTypeValidator taxCodeAndTaxTypeValidator,
            NominalTransactionAnalysisValidator nominalTransactionAnalysisValidator)
        {
            _taxCodeAndTaxTypeValidator = taxCodeAndTaxTypeValidator ?? throw new ArgumentNullException(nameof(taxCodeAndTaxTypeValidator));
            _nominalTransactionAnalysisValidator = nominalTransactionAnalysisValidator ?? throw new ArgumentNullException(nameof(nominalTransactionAnalysisValidator));
        }

        protected override List<IDTOValidator> Validators
        {
            get
            {
                // Created on first read and stored, so later reads reuse it; the analysis
                // validator is listed before the tax validator.
                return _validators ?? (_validators = new List<IDTOValidator>
                {
                    _nominalTransactionAnalysisValidator,
                    _taxCodeAndTaxTypeValidator
                });
            }
        }
    }
}
