/*
 * Narrows the order project-code browse to sales orders. It loads project codes for the account
 * returned by a supplied callback, and that callback is called on each load instead of once at
 * construction.
 */
using Prilelia.Excelerator.Sage200.Browses.Order;
using Prilelia.Excelerator.Sage200.Types.Browse;
using Prilelia.Sage200.Finance.Server.Types.SalesOrder.Detail;
using Prilelia.Sage200.Finance.Server.Types.SalesOrder.Header;
using System;
using System.Collections.Generic;
using System.Linq;
using System.Threading.Tasks;
using Prilelia.DTO.Base.Models;

namespace Prilelia.Excelerator.Sage200.Browses.SOP
{
    public partial class ProjectCodesBrowse<TDetail, THeader> : OrderProjectCodesBrowse<TDetail, THeader>
        where TDetail : SalesOrderItemDTO
        where THeader : SalesOrderDTOBase
    {
        #region Private Fields

        private Func<string> _getAccount = null;

        #endregion

        #region Constructor

        public ProjectCodesBrowse(IBrowseServiceParams browseServiceParams, Func<string> getAccount) : this(browseServiceParams)
        {
            _getAccount = getAccount;
        }
        #endregion

        #region Implementation of OrderProjectCodesBrowse Property

        protected override Func<BrowseGetDataArgs, Task<List<object>>> GetSourceData
        {
            // Runs the server call on a worker thread, boxes each code to object to match the base
            // list type, and ignores the BrowseGetDataArgs argument.
            get { return _ => Task.Run(() => BrowseServicesServer.GetProjectCodesForSOP(_getAccount()).ToList().Select(x => (object)x).ToList()); }
        }
        #endregion
    }
}
