/*
 * Provides a pick list of supplier payment groups. The data getter fetches all payment groups from
 * the purchase ledger browse service on a background task. Field metadata comes from
 * PaymentGroupDTO. When a row is picked, its code and description are written into the supplier's
 * payment group columns on the chosen sheet line.
 */
#region Using

using System;
using System.Collections.Generic;
using System.Linq;
using System.Linq.Expressions;
using System.Threading.Tasks;
using Prilelia.DTO.Base.MetaData;
using Prilelia.DTO.Base.Models;
using Prilelia.Excelerator.Sage200.Types.Browse;
using Prilelia.Excelerator.UI.BrowseCore;
using Prilelia.Sage200.Finance.Server.Types;
using Prilelia.Sage200.Finance.Server.Types.PurchaseLedger;

#endregion

namespace Prilelia.Excelerator.Sage200.Suppliers.Browses
{
    public class PaymentGroups : BrowseExceleratorBase
    {
        private readonly IPLBrowseServiceParams _plBrowseServiceParams;

        public PaymentGroups(IPLBrowseServiceParams plBrowseServiceParams) : base(plBrowseServiceParams, nameof(PaymentGroups))
        {
            Caption = "Payment Groups";
            _plBrowseServiceParams = plBrowseServiceParams;
        }

        protected override IDictionary<string, int> SetDefaultFields(IEnumerable<BrowseMetadata> allFields)
        {
            // Code, Description, PaymentType and IsElectronic are ranked 1 to 4 and matched
            // against every available field by SetDefaultFieldsToList. Only the first two are
            // later copied to the sheet.
            var res = new Dictionary<string, int>
            {
                {"Code", 1},
                {"Description", 2},
                {"PaymentType", 3},
                {"IsElectronic", 4}
            };

            return SetDefaultFieldsToList(allFields, res);
        }

        protected override void CopyResult(int lineIndex, object resultSet)
        {
            // Casts the chosen row to PaymentGroupDTO. Code fills the PaymentGroup column and
            // Description fills PaymentGroupDescription, so one pick sets both columns.
            var r = resultSet as PaymentGroupDTO;
            SpreadsheetIOAPI.PutValue<SupplierDTO>(lineIndex, x => x.PaymentGroup, r.Code);
            SpreadsheetIOAPI.PutValue<SupplierDTO>(lineIndex, x => x.PaymentGroupDescription, r.Description);
        }

        protected override Task<List<BrowseMetadata>> InternalGetAvailableFields(BrowseServiceArgs serviceArgs)
        {
            return Task.Run(InternalGetAvailableFieldsDTO<PaymentGroupDTO>);
        }

        protected override Func<BrowseGetDataArgs, Task<List<object>>> GetSourceData
        {
            get
            {
                return _ =>
                {
                    // The browse arguments are ignored, so each call returns every payment group.
                    // The service call runs off the calling thread, and the DTOs are returned as a
                    // list of objects.
                    return Task.Run(() =>
                    {
                        var res = _plBrowseServiceParams.PLBrowseServices.GetSupplierPaymentGroups();

                        return res.ToList<object>();
                    });
                };
            }
        }
    }
}
