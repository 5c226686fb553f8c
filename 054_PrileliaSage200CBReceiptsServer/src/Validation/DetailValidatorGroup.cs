using System;
using System.Collections.Generic;
using System.Linq;
using Prilelia.API.Common.Validation;
using Prilelia.DTO.Base;
using Prilelia.Sage200.CBReceipts.Server.Validation.Detail;
using Prilelia.Sage200.Server.Types;
using Prilelia.Sage200.Server.Validation;

namespace Prilelia.Sage200.CBReceipts.Server.Validation
{
    /// <summary>
    /// The checks of one line of a receipt or payment: its nominal or project analysis first,
    /// then its tax code and amounts, which work on the item that analysis adds, so they run only
    /// when it passes. Ignored lines are not validated.
    /// </summary>
    public class DetailValidatorGroup : S200DTOValidatorGroup
    {
        private readonly List<IDTOValidator> _analysisValidators;
        private readonly List<IDTOValidator> _amountValidators;

        public DetailValidatorGroup(CBReceiptDetailValidator detailValidator,
            CBReceiptsProjectAnalysisValidator projectAnalysisValidator,
            DetailTaxValidator taxValidator,
            DetailGrossAmountValidator grossAmountValidator,
            DetailTaxAmountValidator taxAmountValidator)
        {
            _analysisValidators = new List<IDTOValidator>
            {
                detailValidator ?? throw new ArgumentNullException(nameof(detailValidator)),
                projectAnalysisValidator ?? throw new ArgumentNullException(nameof(projectAnalysisValidator))
            };
            _amountValidators = new List<IDTOValidator>
            {
                taxValidator ?? throw new ArgumentNullException(nameof(taxValidator)),
                grossAmountValidator ?? throw new ArgumentNullException(nameof(grossAmountValidator)),
                taxAmountValidator ?? throw new ArgumentNullException(nameof(taxAmountValidator))
            };
        }

        protected override List<IDTOValidator> Validators => _analysisValidators.Concat(_amountValidators).ToList();

        protected override bool InternalValidate(BusinessDTO objectToValidate)
        {
            if (((CompanyBusinessDTO)(ExtendedMainBusinessDTO)objectToValidate).IsIgnored)
                return true;

            return RunValidationGroup(_analysisValidators, objectToValidate) &&
                   RunValidationGroup(_amountValidators, objectToValidate);
        }
    }
}
