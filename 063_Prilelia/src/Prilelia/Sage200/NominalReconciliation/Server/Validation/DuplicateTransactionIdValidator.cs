/*
 * Rejects a reconciliation whose item list holds an item with no TransactionID or repeats a
 * TransactionID. An empty list passes. The null check runs first because the grouping below reads
 * TransactionID.Value.
 */
using System;
using System.Collections.Generic;
using Prilelia.Sage200.Finance.Server.NominalLedger;
using Prilelia.Sage200.Finance.Server.Types.NominalReconciliation;
using Prilelia.Sage200.Server.Validation;
using System.Linq;
using Prilelia.Sage200.Finance.Server.NominalReconciliation;
using Sage.Accounting.NominalLedger;

namespace Prilelia.Sage200.NominalReconciliation.Server.Validation
{
    public class DuplicateTransactionIdValidator : DTOValidatorBase<NominalReconciliationDTO>
    {
        /// <summary>
        /// Marks this validator as critical. What that means for the other validators in the group
        /// is decided by DTOValidatorBase and the group, not here.
        /// </summary>
        public override bool IsCritical => true;

        protected override bool InternalValidate(NominalReconciliationDTO objectToValidate)
        {
            if (objectToValidate.NominalReconciliationItemList.Any(d => !d.TransactionID.HasValue))
            {
                AddMessage("DuplicateTransactionIdValidator.TransactionIDRequired");
                return false;
            }
            // Example: IDs 5, 7, 5, 9, 7 form groups 5 and 7 with a count of 2 each, so the
            // message gets "5,7".
            List<int> duplicateIds = objectToValidate.NominalReconciliationItemList
                .GroupBy(x => x.TransactionID.Value)
                .Where(x => x.Count() > 1)
                .Select(x => x.Key)
                .ToList();

            if (duplicateIds.Any())
            {
                AddMessage("DuplicateTransactionIdValidator.DuplicateTransactionId", string.Join(",", duplicateIds));
                return false;
            }

            return true;
        }
    }
}
