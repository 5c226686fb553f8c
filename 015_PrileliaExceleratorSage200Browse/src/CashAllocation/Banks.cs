/*
 * Specialises the bank browse for cash-allocation rows of type T. GetData returns the bank list
 * from the browse services server. CopyResults writes a chosen bank's Id and Name into the
 * BankCode and BankName cells of row useIndex.
 */
using Prilelia.Excelerator.Sage200.Browses.SL;
using Prilelia.Sage200.Finance.Server.Types;
using Prilelia.Sage200.Finance.Server.Types.LedgerInvoice.Allocation;
using Prilelia.Sage200.Finance.Types.Browse;
using Prilelia.Excelerator.Sage200.Types.Browse;
using System;
using System.Collections.Generic;

namespace Prilelia.Excelerator.Sage200.Browses.CashAllocation
{
    using System.Linq.Expressions;
    public class Banks<T> : Banks where T : BankAllocationBaseDTO
    {
        private readonly IBrowseServicesServer _browseServicesServer;
        public Banks(IBrowseServiceParams browseServicesServer) : base(browseServicesServer)
        {
            // The server is read from the params object, so a missing server fails here at
            // construction rather than at the first GetData call.
            _browseServicesServer = browseServicesServer.BrowseServicesServer ?? throw new ArgumentNullException("BrowseServicesServer");
        }

        protected override void CopyResults(int useIndex, BankDTO resultSet)
        {
            // The cast to Expression<Func<T, dynamic>> names the property of T whose cell receives
            // the value.
            SpreadsheetIOAPI.PutValue(useIndex, (Expression<Func<T, dynamic>>)(x => x.BankCode), resultSet.Id);
            SpreadsheetIOAPI.PutValue(useIndex, (Expression<Func<T, dynamic>>)(x => x.BankName), resultSet.Name);
        }

        protected override IList<BankDTO> GetData()
        {
            return _browseServicesServer.GetBanks();
        }
    }
}
