using System.Collections.Generic;
using Autofac.Extras.DynamicProxy;
using Prilelia.API.Common;
using Prilelia.API.Common.Validation;
using Prilelia.API.Types;
using Prilelia.API.Types.Interfaces;
using Prilelia.DTO.Base;
using Prilelia.DTO.Base.Interfaces;
using Prilelia.Sage200.Finance.Server.NominalLedger;
using Prilelia.Sage200.Finance.Server.PurchaseLedger;
using Prilelia.Sage200.Finance.Server.Stock;
using Prilelia.Sage200.Finance.Types.Stock;
using Prilelia.Sage200.Server.Core;
using Prilelia.Sage200.Server.Types;
using Prilelia.Sage200.Server.Validation;
using Prilelia.Sage200.Stock.Server;
using Prilelia.Sage200.Stock.Server.Validation;
using Prilelia.Sage200.Types;
using Sage.Accounting.Stock;

namespace Prilelia.Sage200.Manufacturing.Server
{
    /// <summary>
    /// The server-side objects for the Manufacturing Test harness
    /// </summary>
    public class ManufacturingServerAPI : StockAPIServer, IManufacturingAPI
    {
        /// <summary>
        /// Holds the same StockItemManufacturingSDAO instance that the base class receives as its
        /// master DAO, so lookups here and the base behaviour work on one object.
        /// </summary>
        private readonly StockItemManufacturingSDAO _stockSDAO;

        /// <summary>
        /// Constructor
        /// </summary>
        /// <param name="apiServiceAggregate"></param>
        /// <param name="masterDAO"></param>
        /// <param name="stockSDAO"></param>
        /// <param name="supplierDAO"></param>
        /// <param name="categoryDAO"></param>
        /// <param name="stockValidatorGroup"></param>
        /// <param name="cacheManager"></param>
        /// <param name="nominalAccountSDAO"></param>
        /// <param name="printingService"></param>
        public ManufacturingServerAPI(IAPIServiceAggregate apiServiceAggregate, StockItemManufacturingSDAO masterDAO, IStockSDAO stockSDAO, ISupplierDAO supplierDAO, ICategoryDAO categoryDAO, DTOValidatorGroup stockValidatorGroup, ICacheManager cacheManager, INominalAccountSDAO nominalAccountSDAO, IPrintingService printingService)
            : base(apiServiceAggregate, masterDAO, stockSDAO, supplierDAO, categoryDAO, stockValidatorGroup, cacheManager, nominalAccountSDAO, printingService)
        {
            // The guard checks stockSDAO, but the field is set from masterDAO. A null masterDAO
            // passes this check and only fails later, when a lookup method dereferences the field.
            Ensure.IsNotNull("stockSDAO", stockSDAO, null);
            // The field keeps the concrete StockItemManufacturingSDAO type so the manufacturing
            // lookup methods can be called without a cast.
            this._stockSDAO = masterDAO;
        }

        /// <summary>Gets the replenishment rules.</summary>
        /// <returns>A <see cref="T:List<CodeAndNameDTO>" /> that contains the replenishment rules.</returns>
        public List<CodeAndNameDTO> GetReplenishmentRules()
        {
            // Returns the rule codes and names as the DAO supplies them. This class does no
            // filtering or sorting.
            return _stockSDAO.GetReplenishmentRules();
        }

        /// <summary>Gets the recommendation locations.</summary>
        /// <returns>A <see cref="T:List<CodeAndNameDTO>" /> that contains the recommendation locations.</returns>
        public List<CodeAndNameDTO> GetRecommendationLocations()
        {
            // The list passes through from the DAO unchanged.
            return _stockSDAO.GetRecommendationLocations();
        }

        /// <summary>Gets the replenishment types.</summary>
        /// <returns>A <see cref="T:List<CodeAndNameDTO>" /> that contains the replenishment types.</returns>
        public List<CodeAndNameDTO> GetComponentReplenishments()
        {
            // The list passes through from the DAO unchanged.
            return _stockSDAO.GetComponentReplenishments();
        }
    }
}
