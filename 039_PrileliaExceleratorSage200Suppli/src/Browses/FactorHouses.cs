/*
 * Provides a pick list of factor houses for the supplier sheet. The data getter fetches every
 * factor house from the purchase ledger browse service on a background task. Field metadata comes
 * from FactorHouseDTO. When the user picks a row, CopyResult writes its name, post code and
 * telephone into the supplier columns of that sheet line.
 */
#region Using Directives

using System;
using System.Collections.Generic;
using System.Linq;
using System.Linq.Expressions;
using System.Threading.Tasks;
using Prilelia.DTO.Base.MetaData;
using Prilelia.DTO.Base.Models;
using Prilelia.Excelerator.Sage200.Types.Browse;
using Prilelia.Excelerator.UI.BrowseCore;
using Prilelia.Sage200.Finance.Server.Types.PurchaseLedger;

#endregion

namespace Prilelia.Excelerator.Sage200.Suppliers.Browses
{
    public class FactorHouses : BrowseExceleratorBase
    {
        private readonly IPLBrowseServiceParams _plBrowseServiceParams;

        public FactorHouses(IPLBrowseServiceParams plBrowseServiceParams) : base(plBrowseServiceParams, nameof(FactorHouses))
        {
            Caption = "Factor Houses";
            _plBrowseServiceParams = plBrowseServiceParams;
        }

        /// <summary>
        /// Casts the picked row to FactorHouseDTO. Only three values reach the sheet, so Reference
        /// is shown as a default field but is never copied.
        /// </summary>
        protected override void CopyResult(int lineIndex, object resultSet)
        {
            var r = resultSet as FactorHouseDTO;
            SpreadsheetIOAPI.PutValue<SupplierDTO>(lineIndex, x => x.FactorHouseName, r.Name);
            SpreadsheetIOAPI.PutValue<SupplierDTO>(lineIndex, x => x.FactorHousePostCode, r.PostCode);
            SpreadsheetIOAPI.PutValue<SupplierDTO>(lineIndex, x => x.FactorHouseTelephone, r.Telephone);
        }

        protected override IDictionary<string, int> SetDefaultFields(IEnumerable<BrowseMetadata> allFields)
        {
            // Each field name is ranked 1 to 4, and SetDefaultFieldsToList matches these names
            // against all the available fields.
            var res = new Dictionary<string, int>
            {
                {"Name", 1},
                {"PostCode", 2},
                {"Telephone", 3},
                {"Reference", 4}
            };

            return SetDefaultFieldsToList(allFields, res);
        }

        protected override Task<List<BrowseMetadata>> InternalGetAvailableFields(BrowseServiceArgs serviceArgs)
        {
            // The method group is passed as the task body, so metadata is built from
            // FactorHouseDTO on a thread-pool thread.
            return Task.Run(InternalGetAvailableFieldsDTO<FactorHouseDTO>);
        }

        protected override Func<BrowseGetDataArgs, Task<List<object>>> GetSourceData
        {
            get
            {
                return _ =>
                {
                    // The browse arguments are discarded, so every call fetches the full list
                    // again. ToList<object> relies on IEnumerable covariance to return the DTOs
                    // typed as objects.
                    return Task.Run(() =>
                    {
                        var res = _plBrowseServiceParams.PLBrowseServices.GetFactorHouses();
                        return res.ToList<object>();
                    });
                };
            }
        }
    }
}
