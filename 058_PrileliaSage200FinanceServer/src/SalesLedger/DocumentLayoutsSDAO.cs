/*
 * Provides sales-ledger lookup lists as code/name pairs: finance charge rates, the layout versions
 * registered for a document type, and the statement layout options. Each method reads Sage
 * factories or enum metadata anew and maps the results to CodeAndNameDTO.
 */
using System.Linq;
using System.Collections.Generic;
using System;
using System.Data.SqlClient;
using Prilelia.DTO.Base;
using Prilelia.Sage200.Finance.Server;
using Prilelia.Sage200.Finance.Server.Types;
using Prilelia.Sage200.Server.Core;
using Prilelia.Sage200.Server.Types;
using Prilelia.Sage200.Types;
using Prilelia.Sage200.Types.DAO;
using Sage.Accounting;
using Sage.Accounting.Commercials;
using Sage.Accounting.Common;
using Sage.Accounting.Financials;
using Sage.Accounting.SalesLedger;
using Sage.Accounting.SalesLedger.Visitors;
using Sage.Accounting.Stock;
using Sage.Accounting.SystemManager;
using Sage.Common.Data;
using Sage.Common.Syndication;
using Sage.ObjectStore;

namespace Prilelia.Sage200.Finance.Server.SalesLedger
{
    public class DocumentLayoutsSDAO : SageDAOBase, IDocumentLayoutsSDAO
    {
        public DocumentLayoutsSDAO(IDAOServiceAggregate daoServiceAggregate) : base(daoServiceAggregate)
        {
        }


        public List<CodeAndNameDTO> GetFinanceCharges()
        {
            List<CodeAndNameDTO> financeChargesDTO = Sage.Accounting.SalesLedger.FinanceChargesFactory.Factory.CreateNew().Cast<FinanceCharge>().Select(item =>
            {

                // The charge percent, turned to text with ToString, serves as the code and the
                // description as the name.
                return new CodeAndNameDTO(item.FinanceChargePercent.ToString(), item.Description);
            }).ToList();
            DummyFinanceCharge dummyFinanceCharge = DummyFinanceChargeFactory.Factory.CreateNew();
            // The dummy charge is inserted at index 0, so it always heads the list ahead of the
            // real charges.
            financeChargesDTO.Insert(0, new CodeAndNameDTO(dummyFinanceCharge.FinanceChargePercent.ToString(), dummyFinanceCharge.Description));
            return financeChargesDTO;
        }

        public List<CodeAndNameDTO> GetDocumentLayouts(Prilelia.Sage200.Finance.Types.DocumentTypeEnum enumValue)
        {

            // The Prilelia enum is cast to Sage's DocumentTypeEnum by underlying value, so the two
            // enums must share numbering for the right layouts to be fetched.
            return Sage.Accounting.SystemManager.SYSDocumentLayoutVersionsFactory.Factory.Fetch((Sage.Accounting.Common.Enums.DocumentTypeEnum)enumValue).Cast<SYSDocumentLayoutVersion>().Select(version =>
            {

                // The name slot marks the default version with "Yes" and leaves every other
                // version blank.
                return new CodeAndNameDTO(version.Name, version.IsDefault ? "Yes" : string.Empty);
            }).ToList();

        }

        public List<CodeAndNameDTO> GetStatementLayouts()
        {
            return Enum.GetValues(typeof(StatementLayoutTypeEnum)).Cast<StatementLayoutTypeEnum>().Select(value =>
            {
                // The code is the value converted by the Visual Basic Conversions.ToString helper;
                // the name is the member name with each occurrence of "StatementLayout" removed.
                return new CodeAndNameDTO(Microsoft.VisualBasic.CompilerServices.Conversions.ToString(value),
                    Enum.GetName(typeof(StatementLayoutTypeEnum), value).Replace("StatementLayout", string.Empty));
            }).ToList();
        }
    }
}
