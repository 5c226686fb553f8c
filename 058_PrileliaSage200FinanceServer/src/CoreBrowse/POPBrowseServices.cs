/*
 * Serves purchase order processing browse data after a licence check. This covers purchase order
 * and return rows, supplier price list rows, analysis codes and a confirmation picklist, fetched
 * through the purchase order and supplier price list data-access objects. The confirmation
 * picklist is generated from POPConfirmationIntentEnum and then relabelled with display text.
 * Purchase order column metadata is built on the first request and the same cached list is handed
 * out on later calls.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Prilelia.DTO.Base;
using Prilelia.DTO.Base.Attributes;
using Prilelia.DTO.Base.MetaData;
using Prilelia.DTO.Base.Models;
using Prilelia.Sage200.Finance.Server.POP;
using Prilelia.Sage200.Finance.Server.PurchaseLedger;
using Prilelia.Sage200.Finance.Server.Types;
using Prilelia.Sage200.Finance.Server.Types.BrowseSchema;
using Prilelia.Sage200.Finance.Types;
using Prilelia.Sage200.Finance.Types.Browse;
using Prilelia.Sage200.Server.Core;
using Sage.Accounting.POP;
using Sage.MMS.View.Data.POP;

namespace Prilelia.Sage200.Finance.Server.CoreBrowse
{
    using BrowseMetadata = Prilelia.DTO.Base.MetaData.BrowseMetadata;

    public class POPBrowseServices : BrowseServicesBase, IPOPBrowseServices
    {
        private readonly IPurchaseOrderSDAO _purchaseOrderSDAO;
        private readonly ISupplierPriceListSDAO _supplierPriceListSDAO;

        /// <summary>
        /// Lazily filled metadata cache; null until its getter first builds it.
        /// </summary>
        private List<BrowseMetadata> _porderMetadata;
        private List<BrowseMetadata> _supplierPriceListMetadata;

        public POPBrowseServices(IPurchaseOrderSDAO purchaseOrderSDAO, ISupplierPriceListSDAO supplierPriceListSDAO)
        {
            _purchaseOrderSDAO = purchaseOrderSDAO ?? throw new ArgumentNullException("purchaseOrderSDAO");
            _supplierPriceListSDAO = supplierPriceListSDAO ?? throw new ArgumentNullException("supplierPriceListSDAO");
        }

        public AnalysisCodeDto GetAnalysisCodes(Int16 analysisCodeIndex)
        {
            CheckLicence();
            return _purchaseOrderSDAO.GetAnalysisCodes(analysisCodeIndex);
        }

        public List<object> PurchaseOrdersByFieldsAsObjects(BrowseGetDataArgs dataArgs)
        {
            CheckLicence();
            return _purchaseOrderSDAO.OrdersByFieldsAsObjects(dataArgs);
        }

        /// <summary>
        /// Makes the same OrdersByFieldsAsObjects call as PurchaseOrdersByFieldsAsObjects and
        /// passes dataArgs unchanged.
        /// </summary>
        public List<object> PurchaseReturnsByFieldsAsObjects(BrowseGetDataArgs dataArgs)
        {
            CheckLicence();
            return _purchaseOrderSDAO.OrdersByFieldsAsObjects(dataArgs);
        }

        public List<object> SupplierPriceListByFieldsAsObjects(BrowseGetDataArgs dataArgs)
        {
            CheckLicence();
            return _supplierPriceListSDAO.SupplierPriceListByFieldsAsObjects(dataArgs);
        }

        public List<CodeAndNameDTO> GetConfirmations()
        {
            CheckLicence();
            
            // Builds a code and name list from the enum. The switch below expects each Code to be
            // an enum member name.
            var values = _purchaseOrderSDAO.CreateCodeAndNameListFromEnum<POPConfirmationIntentEnum>(string.Empty, string.Empty);
            foreach (var item in values)
            {
                // A null Code is treated as empty, so it matches no case and keeps its generated
                // name. Enum values not listed below also keep their generated name.
                switch (item.Code ?? "")
                {
                    // The nameof labels keep the case labels in step with the enum member names if
                    // those members are renamed.
                    case nameof(POPConfirmationIntentEnum.ConfirmOnReceipt):
                        item.Name = "Confirm with Goods Received";
                        break;
                    case nameof(POPConfirmationIntentEnum.Confirm):
                        item.Name = "Confirm as Service/Free Text";
                        break;
                    case nameof(POPConfirmationIntentEnum.NoConfirmation):
                        item.Name = "Confirmation Not Required";
                        break;
                }
            }
            // Entries were relabelled in place, so this is the same list the data-access object
            // built.
            return values;
        }
        
        public List<BrowseMetadata> GetPurchaseOrderMetadata()
        {
            // Built once per instance from PurchaseOrderView, limited to the document number and
            // document status columns.
            if (_porderMetadata == null)
                _porderMetadata = new MetadataProvider().GetMetadata(new PurchaseOrderView(), new[] { SalesOrderSchema.DocumentNo, SalesOrderSchema.DocumentStatus }).ToList();

            return _porderMetadata;
        }

        public List<BrowseMetadata> GetSupplierPriceListMetadata()
        {
            return _supplierPriceListMetadata;
        }
    }
}
