using Prilelia.DTO.Base.Interfaces;
using Prilelia.Sage200.Server.Types.Interfaces;

namespace Prilelia.Sage200.Finance.Server.Validation.Ledger
{
    /*
     * service inteface to check access rights for (sales or purchase) ledger module
     */
    public interface ILedgerModuleAccessCheck : IModuleAccessCheck, IReset
    {
        //is the user able to create credit notes
        bool CanCreateCreditNotes();
    }
}
