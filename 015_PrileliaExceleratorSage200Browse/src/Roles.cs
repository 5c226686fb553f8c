/*
 * A code-and-name picker browse for roles, fed by the trader API rather than the browse services
 * server; the chosen role's Code goes into the current range's named column at the selected row.
 */
using Prilelia.DTO.Base;
using Prilelia.Excelerator.Sage200.Types.Browse;
using Prilelia.Sage200.Finance.Server.Types;
using Prilelia.Sage200.Finance.Types;
using Prilelia.Sage200.Finance.Types.Browse;
using System;
using System.Collections.Generic;

namespace Prilelia.Excelerator.Sage200.Browses
{
    public class Roles : CodeAndNameItemsBrowseNew
    {
        private readonly ITraderAPI _traderAPI;
        public Roles(ITraderAPI traderAPI, IBrowseServiceBaseParams browseServiceBaseParams) : base(browseServiceBaseParams)
        {
            // The base constructor has already taken the browse parameters; only the trader API is
            // null-checked here.
            this._traderAPI = traderAPI ?? throw new ArgumentNullException("traderAPI");
        }

        protected override string FormCaption => "Roles";

        protected override void CopyResults(int useIndex, CodeAndNameDTO resultSet)
        {
            // The target column comes from CurrentRange.RangeName, so this writes into whichever
            // named range the browse was opened from.
            SpreadsheetIOAPI.PutValue(useIndex, CurrentRange.RangeName, resultSet.Code);
        }
        protected override IList<CodeAndNameDTO> GetData()
        {
            return _traderAPI.GetRoles();
        }
    }
}
