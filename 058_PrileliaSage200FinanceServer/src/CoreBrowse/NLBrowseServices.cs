/*
 * Serves nominal-ledger lookup lists to browse screens by delegating to the nominal account and
 * transaction analysis data-access objects. The lookup methods call CheckLicence from
 * BrowseServicesBase before querying, so an unlicensed call stops before any data access. Several
 * lookups carry the CacheResultByCompany attribute. Column metadata for the nominal account browse
 * is built lazily on the first request and reused by the same instance afterwards.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Prilelia.DTO.Base;
using Prilelia.DTO.Base.Attributes;
using Prilelia.DTO.Base.MetaData;
using Prilelia.DTO.Base.Models;
using Prilelia.Sage200.Finance.Server.NominalLedger;
using Prilelia.Sage200.Finance.Server.Types;
using Prilelia.Sage200.Finance.Server.Types.BrowseSchema;
using Prilelia.Sage200.Finance.Types.Browse;
using Prilelia.Sage200.Server.Core;
using Sage.MMS.View.Data;

namespace Prilelia.Sage200.Finance.Server.CoreBrowse
{
    using BrowseMetadata = Prilelia.DTO.Base.MetaData.BrowseMetadata;

    public class NLBrowseServices : BrowseServicesBase, INLBrowseServices
    {
        private readonly INominalAccountSDAO _nominalAccountSDAO;
        private readonly INominalTransactionAnalysisSDAO _nominalTransactionAnalysisSDAO;


        /// <summary>
        /// Holds the nominal account column metadata and stays null until GetNominalAccountMetadata
        /// first runs.
        /// </summary>
        private IEnumerable<BrowseMetadata> _nominalAccountMetadata;


        public NLBrowseServices(INominalAccountSDAO nominalAccountSDAO, INominalTransactionAnalysisSDAO nominalTransactionAnalysisSDAO)
        {
            _nominalAccountSDAO = nominalAccountSDAO ?? throw new ArgumentNullException("nominalAccountSDAO");
            _nominalTransactionAnalysisSDAO = nominalTransactionAnalysisSDAO ?? throw new ArgumentNullException("nominalTransactionAnalysisSDAO");
        }

        [CacheResultByCompany]
        public List<CodeAndNameDTO> GetDepartments()
        {
            CheckLicence();
            return _nominalAccountSDAO.GetDepartments();
        }

        [CacheResultByCompany]
        public List<NominalAccountBrowseDTO> GetNominalAccounts()
        {
            CheckLicence();
            return _nominalAccountSDAO.GetNominalAccounts();
        }

        [CacheResultByCompany]
        public List<CodeAndNameDTO> GetCostCentres()
        {
            CheckLicence();
            // Drops cost centres whose code is null, empty or whitespace, then sorts the rest by
            // code with the default string comparer. For example, codes " ", "B" and "A" come back
            // as "A" then "B".
            return (from x in _nominalAccountSDAO.GetCostCentres() where !string.IsNullOrWhiteSpace(x.Code) orderby x.Code select x).ToList();
        }


        [CacheResultByCompany]
        public List<CodeAndNameDTO> GetNominalTransactionAnalyses()
        {
            CheckLicence();
            return _nominalTransactionAnalysisSDAO.GetNominalTransactionAnalysis();
        }



        public List<NominalAccountBrowseDTO> GetNominalAccountsForNLJournals()
        {
            throw new NotImplementedException();
        }

        public List<object> NominalAccountsByFieldsAsObjects(BrowseGetDataArgs dataArgs)
        {
            CheckLicence();
            return _nominalAccountSDAO.NominalAccountsByFieldsAsObjects(dataArgs);
        }

        /// <summary>
        /// Makes the same data-access call as GetNominalTransactionAnalyses, but without the
        /// CacheResultByCompany attribute.
        /// </summary>
        public List<CodeAndNameDTO> GetNominalTransactionAnalysises()
        {
            CheckLicence();
            return _nominalTransactionAnalysisSDAO.GetNominalTransactionAnalysis();
        }

        public List<BrowseMetadata> GetNominalAccountMetadata()
        {
            // Built once per instance from NominalAccountView and limited to the four listed
            // nominal account schema fields.
            if (_nominalAccountMetadata == null)
                _nominalAccountMetadata = new MetadataProvider().GetMetadata(new NominalAccountView(), new[] { NominalAccountSchema.NominalAccount ,NominalAccountSchema.CostCentre ,NominalAccountSchema.Department ,NominalAccountSchema.NominalName });

            // ToList hands out a new list on each call, so a caller that adds or removes entries
            // does not change the cached sequence.
            return _nominalAccountMetadata.ToList();
        }
    }
}
