using System.Collections.Generic;
using Prilelia.DTO.Base;
using Prilelia.DTO.Base.Interfaces;
using Prilelia.DTO.Base.Models;
using Prilelia.Sage200.Finance.Server.Types;
using Prilelia.Sage200.Finance.Server.Types.NominalLedger;
using Prilelia.Sage200.Finance.Types;
using Prilelia.Sage200.Finance.Types.Browse;
using Prilelia.Sage200.Types.DAO;
using Sage.Accounting.Common;
using Sage.Accounting.NominalLedger;
using Sage.Common.Data;


namespace Prilelia.Sage200.Finance.Server.NominalLedger
{
    /// <summary>
    /// Nominal accounts are identified by account number, cost centre and department together.
    /// Every lookup takes all three.
    /// </summary>
    public interface INominalAccountSDAO : ISageBaseDAO
    {
        /// <summary>
        /// This will provide the list of cost centres the browse dialog must consist of.
        /// </summary>
        List<CodeAndNameDTO> GetCostCentres();

        /// <summary>
        /// This will provide the list of departments the browse dialog must consist of.
        /// </summary>
        List<CodeAndNameDTO> GetDepartments();

        /// <summary>
        /// This will provide the list of nominals the browse dialog must consist of
        /// </summary>
        List<NominalAccountBrowseDTO> GetNominalAccounts();

        /// <summary>
        /// Retrieve browse dto containing nominal account details against specified account number, cost centre and department
        /// </summary>
        NominalAccountBrowseDTO FetchBrowseDTO(string accountNumber, string costCentre, string department);

        /// <summary>
        /// Checks the full combination of account number, cost centre and department.
        /// </summary>
        bool Exists(NominalCodeDTO nominalCode);

        /// <summary>
        /// Same three-part key as FetchBrowseDTO, but returns the Sage object.
        /// </summary>
        NominalCode FetchNominalCodeObject(string accountNumber, string costCentre, string department);

        /// <summary>
        /// Same three-part key, returning the Sage specification rather than an account object.
        /// </summary>
        NominalSpecification GetNominalSpecification(string accountNumber, string costCentre, string department);

        /// <summary>
        /// Takes a cache explicitly for callers where none is supplied by default.
        /// </summary>
        NominalSpecification GetNominalSpecification(NominalCodeDTO nominalCode, ICacheManager cacheManager);

        /// <summary>
        /// This will provide the list of nominals which will be allowed the Post Tax settings.
        /// </summary>
        List<NominalAccountBrowseDTO> GetNominalAccountsForNLJournals();

        /// <summary>
        /// This method will provide filtered nominal accounts in return of query the provider interface allows to build
        /// Here we're not specifying the generic type as <TDTO> where TDTO : BrowseGetDataArgs, this will cause an issue in Unity Injections, so while resolving the type we are setting the instance pointing to the NominalAccount, and type as object
        /// </summary>
        List<object> NominalAccountsByFieldsAsObjects(BrowseGetDataArgs dataArgs);

        /// <summary>
        /// This method get called while processing screens like SOP, POP, TAX, NL Journals. We need to make sure that it returns the nominal code along-with costcentre and department. This method also get called while processing the Nominal Account to get the nominal code and then populate the nominal ledger. Here we need to make sure no costcentre and department is passed that we are passing here.Where Value=XXXXXXXX
        /// </summary>
        NominalCode FetchNominalCodeObject(NominalCodeDTO nominalCode);

        /// <summary>
        /// Cache-supplied form of the lookup above.
        /// </summary>
        NominalCode FetchNominalCodeObject(NominalCodeDTO nominalCode, ICacheManager cacheManager);

        /// <summary>
        /// new() lets the method create result DTOs itself. Results are limited to the nominal
        /// account with this key.
        /// </summary>
        List<TDTO> GetNLTransactionsByCode<TDTO>(DbKey nlDBKey, NLTransactionsDataServiceArgs dataArgs) where TDTO : NLTransactionDTO, new();
        /// <summary>
        /// This method is usually getting used in create route refresh, after page re-load.
        /// The method gets called after create is complete. Connected clients refresh their data by calling getdata with the ids of newly created items.
        /// This method also applies paging and sorting at underline data.
        /// </summary>
        List<TDTO> GetNLTransactionsByID<TDTO>(List<long> idList, BrowseGetDataArgs dataArgs) where TDTO : NLTransactionDTO, new();

    }
}
