/*
 * Extends the API service aggregate with settable data-access objects for project codes, project
 * items, currencies, banks and tax codes, plus the factory that builds the receipts list validator
 * group.
 */
using Prilelia.API.Common;
using Prilelia.Sage200.Finance.Server;
using Prilelia.Sage200.Finance.Server.ProjectAccounting;
using Prilelia.Sage200.Server.Core;
using Prilelia.Sage200.Server;

namespace Prilelia.Sage200.CBReceipts.Server
{
    public interface ICBServiceAggregate : IAPIServiceAggregate
    {
        IProjectCodeSDAO ProjectCodeSDAO { get; set; }
        IProjectItemSDAO ProjectItemSDAO { get; set; } 
        ICurrencySDAO CurrencySDAO { get; set; }
        IBankSDAO BankSDAO { get; set; }
        ITaxCodesAndTypesSDAO TaxAndTypeCodesSDAO { get; set; }
        Validation.CBReceiptsListValidatorGroup.Factory CBReceiptsValidatorGroupFactory { get; set; }
        
    }
}
