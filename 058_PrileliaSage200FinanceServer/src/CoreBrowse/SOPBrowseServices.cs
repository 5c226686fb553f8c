/*
 * Sales order processing browse service that passes order, address, analysis-code and
 * document-status queries to a single injected ISOPDAOBase. Fulfilment and confirmation lists are
 * built from Sage enums: fulfilment entirely in this class, and confirmation through the DAO's
 * enum helper followed by relabelling here. Invoice metadata is rebuilt on every call through a
 * static method. Sales order metadata is built once and cached on the instance.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Prilelia.DTO.Base;
using Prilelia.DTO.Base.MetaData;
using Prilelia.DTO.Base.Models;
using Prilelia.Sage200.Finance.Server.OrderProcessing;
using Prilelia.Sage200.Finance.Server.SOP;
using Prilelia.Sage200.Finance.Server.Types;
using Prilelia.Sage200.Finance.Server.Types.BrowseSchema;
using Prilelia.Sage200.Finance.Types;
using Prilelia.Sage200.Types.Browse;
using Prilelia.Sage200.Server.Core;
using Sage.MMS.View.Data.SOP;
using Sage.MMS.View.Data.Invoicing;
using Sage.Accounting.Stock;

namespace Prilelia.Sage200.Finance.Server.CoreBrowse
{
    using BrowseMetadata = Prilelia.DTO.Base.MetaData.BrowseMetadata;

    public class SOPBrowseServices : BrowseServicesBase, ISOPBrowseServices
    {
        private readonly ISOPDAOBase _sopdaoBase;

        public SOPBrowseServices(ISOPDAOBase salesOrderSDAO)
        {
            // Fails fast on a null DAO, so every method can use _sopdaoBase without checking it.
            _sopdaoBase = salesOrderSDAO ?? throw new ArgumentNullException(nameof(salesOrderSDAO));
        }

        public List<object> OrdersByFieldsAsObjects(BrowseGetDataArgs dataArgs)
        {
            CheckLicence();
            return _sopdaoBase.OrdersByFieldsAsObjects(dataArgs);
        }


        public List<DeliveryAddressDTO> GetAccountAddresses(string customerName)
        {
            CheckLicence();
            return _sopdaoBase.GetCustomerAddresses(customerName);
        }

        public List<CodeAndNameDTO> GetFulfilments()
        {
            CheckLicence();
            // Each enum member becomes one entry. Its Code is the numeric value in "D" format, and
            // its Name is the member name with "EnumFulfilment" removed. For example, a member
            // with value 2 whose name is EnumFulfilment followed by X gives Code "2" and Name "X".
            return Enum.GetValues(typeof(SOPOrderFulfilmentMethodEnum)).Cast<SOPOrderFulfilmentMethodEnum>().Select(value => new CodeAndNameDTO(
                value.ToString("D"),
                Enum.GetName(typeof(SOPOrderFulfilmentMethodEnum), value).Replace("EnumFulfilment", string.Empty))).ToList();

        }

        public AnalysisCodeDto GetAnalysisCodes(short index)
        {
            CheckLicence();
            return _sopdaoBase.GetAnalysisCodes(index);
        }

        public List<CodeAndNameDTO> GetConfirmations()
        {
            CheckLicence();
            // The switch below matches Code against member names. Entries with codes it does not
            // list keep the name the DAO assigned.
            var confirmations = _sopdaoBase.CreateCodeAndNameListFromEnum<Sage.Accounting.SOP.SOPConfirmationIntentEnum>(string.Empty, string.Empty);
            foreach (var item in confirmations)
            {
                // Coalescing to "" lets a null Code reach the switch without throwing; it then
                // matches no case and is left alone.
                switch (item.Code ?? "")
                {
                    case "ConfirmOnDespatch":
                        item.Name = "Confirm With Goods Despatched/Received";
                        break;
                    case "Confirm":
                        item.Name = "Confirm as Service/Free Text";
                        break;
                    case "NoConfirmation":
                        item.Name = "Confirmation Not Required";
                        break;
                }
            }

            return confirmations;
        }

        public List<CodeAndNameDTO> GetDocumentStatus()
        {
            CheckLicence();
            return _sopdaoBase.GetDocumentStatus();
        }

        public List<BrowseMetadata> GetSOPInvoiceMetadata()
        {
            return GetSOPInvoiceMetadataStatic();
        }

        /// <summary>
        /// Being static, this can run without a service instance. It builds a new list every time,
        /// so callers may safely modify it.
        /// </summary>
        public static List<BrowseMetadata> GetSOPInvoiceMetadataStatic()
        {
            return new MetadataProvider().GetMetadata(new InvoiceView(), new[] { SOPInvoiceSchema.DocumentNo, SOPInvoiceSchema.DocumentType }).ToList();
        }

        /// <summary>
        /// Null until GetSalesOrderMetadata first runs; after that the same list is returned for
        /// the life of the instance.
        /// </summary>
        private List<BrowseMetadata> _sorderMetadata;
        public List<BrowseMetadata> GetSalesOrderMetadata()
        {
            if (_sorderMetadata == null)
            {
                _sorderMetadata = new MetadataProvider().GetMetadata(new SalesOrderView(), new[] { SalesOrderSchema.DocumentNo, SalesOrderSchema.DocumentStatus }).ToList();
            }
            return _sorderMetadata;
        }
    }
}
