/*
 * Bank data access: lists banks as DTOs for browsing, or fetches a single Sage Bank by its code.
 */
using System.Collections.Generic;
using Prilelia.Sage200.Finance.Server.Types;
using Prilelia.Sage200.Types.DAO;
using Sage.Accounting.CashBook;

namespace Prilelia.Sage200.Finance.Server
{
    public interface IBankSDAO : ISageBaseDAO
    {
        List<BankDTO> GetBanks();

        Bank GetBank(string bankCode);
    }
}
