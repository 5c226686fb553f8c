/*
 * Offers a pick list of an account's delivery addresses for a sales order row in the spreadsheet
 * and fills the row with the chosen address. GetData reads the account code from the current row
 * at Index and asks the SOP browse services for that account's addresses. CopyResults then writes
 * the selected DeliveryAddressDTO into the TOrder columns of the row at useIndex.
 */
using System.Collections.Generic;
using Microsoft.VisualBasic.CompilerServices;
using Prilelia.Sage200.Finance;
using Prilelia.Sage200.Finance.Server;
using Prilelia.Sage200.Finance.Types;
using Prilelia.Excelerator.Sage200.Types.Browse;
using Prilelia.Excelerator.Sage200.Types;
using Prilelia.Excelerator.Types.Interfaces;
using Prilelia.Sage200.Finance.Server.Types;
using Prilelia.Sage200.Finance.Server.Types.OrderProcessing.Header;

namespace Prilelia.Excelerator.Sage200.Browses.SOP
{
    /// <summary>
    /// TOrder sets which order type's spreadsheet columns are read and written, and it must derive
    /// from OrderDTO.
    /// </summary>
    public class DeliveryAddressesBrowse<TOrder> : Prilelia.Excelerator.Sage200.Browses.Trader.DeliveryAddresses where TOrder : OrderDTO
    {
        public DeliveryAddressesBrowse(ISOPBrowseServices sopBrowseServices, Prilelia.Excelerator.Sage200.Types.Browse.IBrowseServiceBaseParams browseServiceBaseParams) : base(sopBrowseServices, browseServiceBaseParams)
        {
        }

        /// <summary>
        /// Copies twelve address and contact fields, from postal name to email, into the matching
        /// TOrder columns of the target row. The account column and any field not listed here keep
        /// their values.
        /// </summary>
        protected override void CopyResults(int useIndex, Prilelia.Sage200.Finance.Server.Types.DeliveryAddressDTO resultSet)
        {
            SpreadsheetIOAPI.PutValue<TOrder>(useIndex, x => x.PostalName, resultSet.PostalName);
            SpreadsheetIOAPI.PutValue<TOrder>(useIndex, x => x.AddressLine1, resultSet.AddressLine1);
            SpreadsheetIOAPI.PutValue<TOrder>(useIndex, x => x.AddressLine2, resultSet.AddressLine2);
            SpreadsheetIOAPI.PutValue<TOrder>(useIndex, x => x.AddressLine3, resultSet.AddressLine3);
            SpreadsheetIOAPI.PutValue<TOrder>(useIndex, x => x.AddressLine4, resultSet.AddressLine4);
            SpreadsheetIOAPI.PutValue<TOrder>(useIndex, x => x.City, resultSet.City);
            SpreadsheetIOAPI.PutValue<TOrder>(useIndex, x => x.County, resultSet.County);
            SpreadsheetIOAPI.PutValue<TOrder>(useIndex, x => x.Country, resultSet.Country);
            SpreadsheetIOAPI.PutValue<TOrder>(useIndex, x => x.DeliveryPostcode, resultSet.DeliveryPostcode);
            SpreadsheetIOAPI.PutValue<TOrder>(useIndex, x => x.Telephone, resultSet.Telephone);
            SpreadsheetIOAPI.PutValue<TOrder>(useIndex, x => x.Fax, resultSet.Fax);
            SpreadsheetIOAPI.PutValue<TOrder>(useIndex, x => x.Email, resultSet.Email);
        }

        protected override IList<Prilelia.Sage200.Finance.Server.Types.DeliveryAddressDTO> GetData()
        {
            var accountCode = Conversions.ToString(SpreadsheetIOAPI.GetValue<TOrder>(Index, x => x.Account));
            // A missing account cell is turned into an empty string, so GetAccountAddresses always
            // receives a non-null code.
            if (accountCode == null)
                accountCode = string.Empty;
            return _sopBrowseServices.GetAccountAddresses(accountCode);
        }
    }
}
