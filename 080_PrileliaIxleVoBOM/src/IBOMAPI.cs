/*
 * Declares a WCF service contract with four operations: units, special materials by code, a stock
 * list, and BOM headers, where GetData takes the same StockCodeBrowseDTO type that GetStocks
 * returns, so a caller can pass back a selection from that list.
 */
using Prilelia.DTO.Base;
using Prilelia.IxleVo.Common.Types;
using System.Collections.Generic;
using Prilelia.IxleVo.Finance.Types.BOM;
using Prilelia.IxleVo.Distribution.Types.ST;
using System.ServiceModel;
using Prilelia.DTO.Base.Attributes;
using Prilelia.IxleVo.Common;
using Prilelia.API.Types.Interfaces;

namespace Prilelia.IxleVo.BOM
{ 
    /// <summary>
    /// Registers BOMBaseDTO and BOMHeaderDTO with the WCF serializer so instances of them can cross
    /// the service boundary.
    /// </summary>
    [ServiceContract(Namespace = "http://www.vendor.example/IxleVo")]
    [ServiceKnownType(typeof(BOMBaseDTO))]
    [ServiceKnownType(typeof(BOMHeaderDTO))]
    public interface IBOMAPI : IBusinessAPI
    {
        [OperationContract] [CompanyPermissionRequired]
        List<CodeAndNameDTO> GetUnits();

        [OperationContract] [CompanyPermissionRequired]
        List<SpecialMaterialDTO> GetSpecialMaterials(List<string> codes);

        [OperationContract]
        [CompanyPermissionRequired]
        IList<StockCodeBrowseDTO> GetStocks();

        [OperationContract] [CompanyPermissionRequired]
        List<BOMHeaderDTO> GetData(List<StockCodeBrowseDTO> codes);
    }
}
