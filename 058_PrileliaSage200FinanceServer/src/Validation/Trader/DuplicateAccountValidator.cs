/*
 * Warns when a batch BusinessDTO holds more than one trader child with the same AccountReference.
 * Children are scanned in order while the references already seen are kept. Each repeat adds a
 * line to a report text. When any repeat exists, the outcome comes from IgnoreWarning, which is
 * given that report.
 */
using Prilelia.Sage200.Finance.Server.Types;
using Prilelia.Sage200.Server.Types;
using Prilelia.Sage200.Server.Validation;
using System;
using System.Collections.Generic;
using System.Text;

namespace Prilelia.Sage200.Finance.Server.Validation.Trader
{
	public class DuplicateAccountValidator : DTOWarningValidator<DTO.Base.BusinessDTO>
	{
		public DuplicateAccountValidator(IValidatorServiceAggregate validatorServiceAggregate) : base(validatorServiceAggregate)
		{
		}

		protected override bool InternalValidate(DTO.Base.BusinessDTO objectToValdate)
		{
			var result = true;
			var childs = objectToValdate.Children;
			MessageParameters = new List<string>();
			var references = new List<string>();
			var reportBuilder = new StringBuilder();
			reportBuilder.AppendLine(
				"Each duplicated account will be overwriten with the last value entered. Do you want to continue?");
			reportBuilder.AppendLine("Following records are duplicated:");
			// Every child is cast to TraderDTO, so a child of another type throws
			// InvalidCastException. References are compared exactly: for A1, B2, A1 one line
			// reading "Duplicate record found - A1." is added, and each further repeat adds
			// another line.
			foreach (TraderDTO trader in childs)
			{
				if (references.Contains(trader.AccountReference))
				{
					reportBuilder.AppendLine($"Duplicate record found - {trader.AccountReference}.");
					result = false;
				}
				else
				{
					references.Add(trader.AccountReference);
				}
			}

			// Short-circuits, so IgnoreWarning is consulted only when a duplicate was found.
			return (result || IgnoreWarning(objectToValdate, reportBuilder.ToString()));

		}

	}
}
