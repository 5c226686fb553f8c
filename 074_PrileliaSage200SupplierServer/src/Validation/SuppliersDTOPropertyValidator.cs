/*
 * Property validation for supplier DTOs. The metadata delegate is passed straight to the base,
 * which does all the work.
 */
using System;
using Prilelia.API.Types.MetaData;
using Prilelia.Sage200.Finance.Server.Types.PurchaseLedger;
using Prilelia.Sage200.Server.Validation;

namespace Prilelia.Sage200.Supplier.Server.Validation
{
	public class SuppliersDTOPropertyValidator : DTOPropertyValidatorBase<SupplierDTO>
	{
		public SuppliersDTOPropertyValidator(Func<MetaDataDefinition> metaDataSource) : base(metaDataSource)
		{
		}
	}
}
