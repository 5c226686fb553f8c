/*
 * Reads Sage 200 nominal transaction analysis codes: the full list as code and description pairs,
 * a lookup of one code, and an existence check built on that lookup. Each method creates a new
 * analysis code collection through its factory, so nothing is shared or cached between calls.
 */
#region Directives

using Prilelia.DTO.Base;
using Prilelia.Sage200.Server.Core;
using Prilelia.Sage200.Types.DAO;

#endregion Directives

using System.Collections.Generic;
using System.Linq;
using Sage.Accounting.NominalLedger;
using Sage.Accounting.NominalLedger.Views;
using Sage.Common.Expressions;
using Sage.ObjectStore.Builder;
using Field = Sage.ObjectStore.Field;
using ExtensionMethods = Prilelia.Sage200.Server.Utility.ExtensionMethods;

#region namespace

namespace Prilelia.Sage200.Finance.Server.NominalLedger
{
    public class NominalTransactionAnalysisSDAO : SageDAOBase, INominalTransactionAnalysisSDAO
    {
        #region Constructor

        public NominalTransactionAnalysisSDAO(IDAOServiceAggregate daoServiceAggregate) : base(daoServiceAggregate)
        {
        }

        #endregion Constructor

        #region Methods

        /// <summary>
        /// Each code's Description fills the name part of its pair.
        /// </summary>
        public List<CodeAndNameDTO> GetNominalTransactionAnalysis()
        {
            return Sage.Accounting.NominalLedger.NominalTransactionAnalysisCodesFactory.Factory.CreateNew().Cast<Sage.Accounting.NominalLedger.NominalTransactionAnalysisCode>()
                .Select(code => new CodeAndNameDTO(code.Code, code.Description)).ToList();
        }

        /// <summary>
        /// True when GetAnalysisCode returns an object for the code. This runs the same query as
        /// GetNominalTransactionAnalysis(string).
        /// </summary>
        public bool Exist(string code)
        {
            var result = NominalTransactionAnalysisCodesFactory.Factory.CreateNew().GetAnalysisCode(code);

            return result != null ? true : false;
        }
        /// <summary>
        /// Returns whatever GetAnalysisCode gives for the code, the same value that Exist tests for
        /// non-null.
        /// </summary>
        public Sage.Accounting.NominalLedger.NominalTransactionAnalysisCode GetNominalTransactionAnalysis(string code)
        {
            var result = NominalTransactionAnalysisCodesFactory.Factory.CreateNew().GetAnalysisCode(code);

            return result;
        }
       
        #endregion Methods
    }
}
#endregion namespace
