/*
 * Lets the user pick one of the delivery addresses held for the account on a purchase order row
 * and copies it onto that row. GetData reads the Account value of row Index as text and asks the
 * purchase order API for that account's addresses. CopyResults is handed one DeliveryAddressDTO
 * and a target row and writes its fields through the spreadsheet API.
 */
using Prilelia.Excelerator.Sage200.Browses;
using Prilelia.Excelerator.Types.Browse;
using Prilelia.Sage200.Finance.Server.Types;
using Prilelia.Sage200.Finance.Server.Types.PurchaseOrder;
using Prilelia.Sage200.Finance.Server.Types.PurchaseOrder.Header;
using Prilelia.Sage200.Finance.Types;
using Prilelia.Sage200.Finance.Types.PurchaseOrder;
using System;
using System.Collections.Generic;

namespace Prilelia.Excelerator.Sage200.PurchaseOrder.Browses
{
    public class DeliveryAddressesBrowse : Prilelia.Excelerator.Sage200.Browses.Trader.DeliveryAddresses
{
#region Constructor

/// <summary>
/// The browse services and base parameters go to the base class; only the order API is kept here,
/// for fetching addresses.
/// </summary>
public DeliveryAddressesBrowse(ISOPBrowseServices sopBrowseServices, IPurchaseOrderAPI orderAPI, IBrowseExceleratorBaseParams browseExceleratorBaseParams)
: base(sopBrowseServices, browseExceleratorBaseParams)
{
// Rejecting a null API here means GetData can call it without a null check.
if (orderAPI == null) throw new ArgumentNullException("orderAPI");

_orderAPI = orderAPI;
}

IPurchaseOrderAPI _orderAPI;
#endregion

/// <summary>
/// Writes twelve address and contact fields into row useIndex, which may differ from Index, the row
/// the account was read from.
/// </summary>
protected override void CopyResults(int useIndex, DeliveryAddressDTO resultSet)

{
SpreadsheetIOAPI.PutValue<PurchaseOrderDTO>(useIndex, x => x.PostalName, resultSet.PostalName);
SpreadsheetIOAPI.PutValue<PurchaseOrderDTO>(useIndex, x => x.AddressLine1, resultSet.AddressLine1);
SpreadsheetIOAPI.PutValue<PurchaseOrderDTO>(useIndex, x => x.AddressLine2, resultSet.AddressLine2);
SpreadsheetIOAPI.PutValue<PurchaseOrderDTO>(useIndex, x => x.AddressLine3, resultSet.AddressLine3);
SpreadsheetIOAPI.PutValue<PurchaseOrderDTO>(useIndex, x => x.AddressLine4, resultSet.AddressLine4);
SpreadsheetIOAPI.PutValue<PurchaseOrderDTO>(useIndex, x => x.City, resultSet.City);
SpreadsheetIOAPI.PutValue<PurchaseOrderDTO>(useIndex, x => x.County, resultSet.County);
SpreadsheetIOAPI.PutValue<PurchaseOrderDTO>(useIndex, x => x.Country, resultSet.Country);
SpreadsheetIOAPI.PutValue<PurchaseOrderDTO>(useIndex, x => x.DeliveryPostcode, resultSet.DeliveryPostcode);
SpreadsheetIOAPI.PutValue<PurchaseOrderDTO>(useIndex, x => x.Telephone, resultSet.Telephone);
SpreadsheetIOAPI.PutValue<PurchaseOrderDTO>(useIndex, x => x.Fax, resultSet.Fax);
SpreadsheetIOAPI.PutValue<PurchaseOrderDTO>(useIndex, x => x.Email, resultSet.Email);
}

/// <summary>
/// Returns whatever list the API gives for the account, unchanged; no filtering or sorting is done
/// here.
/// </summary>
protected override IList<DeliveryAddressDTO> GetData()
{
// The Account value is read from row Index, not the row that CopyResults writes to. If GetValue
// returns null, ToString throws before the API is called.
var account = SpreadsheetIOAPI.GetValue<PurchaseOrderDTO>(Index, x => x.Account).ToString();

return _orderAPI.GetAccountAddresses(account);
}
}
}
