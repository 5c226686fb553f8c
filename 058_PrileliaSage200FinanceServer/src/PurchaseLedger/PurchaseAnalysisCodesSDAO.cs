/*
 * Looks up the analysis code mappings defined for the purchase ledger supplier entity and returns
 * the values of one chosen mapping as a list of code and name pairs. The caller picks the mapping
 * by a one-based index, and each pair is built from that mapping's friendly property name and one
 * of its values.
 */
namespace Prilelia.Sage200.Finance.Server.PurchaseLedger
{
    using Prilelia.DTO.Base;
    using Prilelia.Sage200.Finance.Server.SalesLedger;
    using Prilelia.Sage200.Server.Core;
    using Prilelia.Sage200.Types.DAO;
    using Sage.Accounting.Common;
    using Sage.Accounting.Common.Factories;
    using Sage.ObjectStore;
    using System;
    using System.Collections.Generic;



    public class PurchaseAnalysisCodesSDAO : SageDAOBase, IAnalysisCodesSDAO
    {
        public PurchaseAnalysisCodesSDAO(IDAOServiceAggregate daoServiceAggregate) : base(daoServiceAggregate)
        {
        }

        /// <summary>
        ///   Get Analysis Code values for Purchase Ledger Supplier record.
        /// </summary>
        /// <param name="index">Anaylsis code index, this MUST be between 1 and 20 inclusive</param>
        public List<CodeAndNameDTO> GetAnalysisCodes(short index)
        {
            // Only indexes 1 to 20 are accepted, and anything outside that range throws before any
            // lookup is made.
            if (index < 1 || index > 20)
                throw new Exception("Invalid analysis code index");

            var analysisCodeMap = AnalysisCodeMappingCollectionFactory.Factory.FetchForEntityInput("Sage.Accounting.PurchaseLedger.Supplier");
            analysisCodeMap.Query.AllowPaging = AllowPagingType.FALSE;
            List<CodeAndNameDTO> result = new List<CodeAndNameDTO>();

            // There may be fewer mappings than the index asks for. For example, index 5 with only
            // 3 mappings returns an empty list, not an error.
            if (index > analysisCodeMap.Count)
                return result;

            // The index is one-based, so index 1 reads the first mapping.
            var analysisCodeMapping = analysisCodeMap[index - 1];

            var propertyName = analysisCodeMapping.FriendlyPropertyName;

            foreach (AnalysisCodeValue code in analysisCodeMapping.AnalysisCode.Values)
            {
                result.Add(new CodeAndNameDTO(propertyName, code.Value));
            }

            return result;
        }
    }
}
