/*
 * Common base for the ledger allocation APIs. It holds the allocation DAO given at construction
 * and requires each subclass to supply AutoAllocate.
 */
using System;
using Prilelia.Sage200.Finance.Types;
using Prilelia.API.Common.Validation;
using Prilelia.Sage200.Server.Core;
using Prilelia.DTO.Base.Core;
using Prilelia.Sage200.Types;

namespace Prilelia.Sage200.Finance.Server.LedgerInvoice.Allocation
{
    public abstract class LedgerAllocationServerAPIBase : S200BusinessAPI
    {
        private LedgerAllocationSDAO _ledgerAllocationSDAO;

        public LedgerAllocationServerAPIBase(IAPIServiceAggregate apiServiceAggregate,LedgerAllocationSDAO  ledgerAllocationSDAO)
            : base(apiServiceAggregate)
        {
            // A null DAO stops construction immediately.
            _ledgerAllocationSDAO = ledgerAllocationSDAO ?? throw new ArgumentNullException(nameof(ledgerAllocationSDAO));
        }
        public abstract IMainBusinessObject AutoAllocate(IMainBusinessObject itemToAllocate);
    }
}
