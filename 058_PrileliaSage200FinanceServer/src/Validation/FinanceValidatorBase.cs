/*
 * Base class for finance validators whose DTOs carry a tax code. It gives them a shared tax code
 * lookup that records a validation message when the code cannot be resolved.
 */
using System;
using System.Linq.Expressions;
using Prilelia.Sage200.Finance.Server.Types;
using Prilelia.Sage200.Server.Types;
using Prilelia.Sage200.Server.Validation;
using Sage.Accounting.TaxModule;

namespace Prilelia.Sage200.Finance.Server.Validation
{
	public abstract class FinanceValidatorBase<T> : DTOWarningValidator<T> where T : ExtendedMainBusinessDTO, ITaxCode
	{
		protected readonly ITaxCodesAndTypesSDAO TaxCodesAndTypesSDAO;

		protected FinanceValidatorBase(IValidatorServiceAggregate validatorServiceAggregate, ITaxCodesAndTypesSDAO taxCodesAndTypesSDAO)
			: base(validatorServiceAggregate)
		{
			TaxCodesAndTypesSDAO = taxCodesAndTypesSDAO ?? throw new ArgumentNullException("taxCodesAndTypesSDAO");
		}

		protected TaxCode ValidateTaxCode(ITaxCode taxCodeDTO)
		{
			// The lookup receives the validator's CacheManager along with the DTO.
			var taxCode = TaxCodesAndTypesSDAO.GetTaxCode(taxCodeDTO, CacheManager);
			if (taxCode == null)
			{
				// The message reports whichever form the DTO used. With TaxCodeShort = 2 the
				// parameter is "2" and the field is TaxCodeShort; with TaxCodeShort null, the text
				// TaxCode and its field are reported. Null is then returned so callers can stop.
				AddMessage(
					"InvalidTaxCode", 
					taxCodeDTO.TaxCodeShort == null ? taxCodeDTO.TaxCode : taxCodeDTO.TaxCodeShort.Value.ToString(),
					taxCodeDTO.TaxCodeShort == null ? (Expression<Func<T, object>>)(x => x.TaxCode) : x => x.TaxCodeShort);
				return null;
			}
			return taxCode;
		}
	}
}
