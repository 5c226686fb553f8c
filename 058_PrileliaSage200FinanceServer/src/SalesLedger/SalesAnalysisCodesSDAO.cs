/*
 * Lists the values of one customer analysis code, chosen by its 1-based position among the
 * analysis code mappings fetched for the Sage customer entity. Each value becomes a CodeAndNameDTO
 * whose first part is the mapping's friendly property name and whose second part is the value.
 */
using Prilelia.Sage200.Server.Core;
using Prilelia.Sage200.Server.Validation;
using Prilelia.Sage200.Types;
using Prilelia.Sage200.Types.DAO;
using Sage.Accounting.Common;
using Prilelia.Sage200.Finance.Server.Types.SalesLedger;
using System;
using System.Collections.Generic;
using Sage.Accounting.Common.Factories;
using Prilelia.DTO.Base;
using Sage.ObjectStore;

namespace Prilelia.Sage200.Finance.Server.SalesLedger
{
    public class SalesAnalysisCodesSDAO : SageDAOBase, IAnalysisCodesSDAO
    {
        public SalesAnalysisCodesSDAO(IDAOServiceAggregate daoServiceAggregate)
            : base(daoServiceAggregate)
        {
        }


        public List<CodeAndNameDTO> GetAnalysisCodes(short index)
        {
            // The index is 1-based and limited to 1 to 20. Anything outside that range throws
            // before any fetch.
            if (index < 1 || index > 20)
            {
                throw new Exception("Invalid analysis code index");
            }

            AnalysisCodeMappingCollection datas = AnalysisCodeMappingCollectionFactory.Factory.FetchForEntityInput("Sage.Accounting.SalesLedger.Customer");
            // Requests all mapping records so that Count and positional indexing cover the full
            // set.
            datas.Query.AllowPaging = AllowPagingType.AllRecords;

            List<CodeAndNameDTO> analysisCodes = new List<CodeAndNameDTO>();

            // An index within 1 to 20 but beyond the mappings present returns an empty list rather
            // than throwing.
            if (index > datas.Count)
            {
                return analysisCodes;
            }

            // Converts from 1-based to 0-based, so index 3 reads datas[2].
            AnalysisCodeMapping codeMapping = datas[index - 1];
            string friendlyName = codeMapping.FriendlyPropertyName;
            AnalysisCodeValues values = codeMapping.AnalysisCode.Values;

            foreach (AnalysisCodeValue item in values)
            {
                // Every entry repeats the same friendly name and differs only in its value.
                analysisCodes.Add(new CodeAndNameDTO(friendlyName, item.Value));
            }

            return analysisCodes;
        }
    }
}
