/*
 * Currency browse for trader allocation sheets. Its rows come from the browse services server's
 * currency list, and the code picked is written into T's ChequeCurrency column.
 */
using Prilelia.DTO.Base;
using Prilelia.Excelerator.Sage200.Types.Browse;
using Prilelia.Sage200.Finance.Server.Types.LedgerInvoice.Allocation;
using Prilelia.Sage200.Finance.Types.Browse;
using System;
using System.Collections.Generic;

namespace Prilelia.Excelerator.Sage200.Browses.LedgerAllocation
{
    public class Currencies<T> : CodeAndNameItemsBrowseNew where T : TraderAllocationDTO
    {
        public Currencies(IBrowseServiceParams browseServicesServer) : base(browseServicesServer)
        {
            // Construction fails when the params carry no server, so GetData can call the field
            // without checking it.
            _browseServicesServer = browseServicesServer.BrowseServicesServer ?? throw new ArgumentNullException("BrowseServicesServer");
        }

        private readonly IBrowseServicesServer _browseServicesServer;

        protected override string FormCaption => "Currencies";
        protected override void CopyResults(int useIndex, CodeAndNameDTO resultSet)
        {
            // The lambda names T's ChequeCurrency property as the target for row useIndex.
            SpreadsheetIOAPI.PutValue<T>(useIndex, x => x.ChequeCurrency, resultSet.Code);
        }

        /// <summary>
        /// Each call asks the server for the list again, since nothing is cached here.
        /// </summary>
        protected override IList<CodeAndNameDTO> GetData() => _browseServicesServer.GetCurrencies();

    }
}
