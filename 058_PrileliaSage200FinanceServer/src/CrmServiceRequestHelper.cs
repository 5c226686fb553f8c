/*
 * Looks up companies, accounts and opportunities through the CRM web service. It builds SQL-style
 * where clauses and reads fields by position from the returned records. The public opportunity
 * methods differ mainly in the clause they pass to GetOpportunitiesInternal, which pages through
 * results and then fills in assigned user, person and channel names. When the static
 * ProgressStatusFilter is set, it adds an oppo_status condition to most opportunity queries. User,
 * channel and person lookups are cached in instance fields, so one helper instance reuses earlier
 * CRM reads across calls.
 */
using Prilelia.DTO.Base;
using Prilelia.Sage200.Finance.Server.CrmSupport;
using Prilelia.Sage200.Finance.Types;
using Prilelia.Sage200.CrmService;
using Microsoft.VisualBasic.CompilerServices;
using System;
using System.Collections.Generic;
using System.Linq;

namespace Prilelia.Sage200.Finance.Server
{
    public class CrmServiceRequestHelper : IServiceRequestHelper
    {
		/// <summary>
		/// Keyed by Pers_PersonId; holds the Person object of the first opportunity that loaded
		/// that person, and later opportunities with the same id are given that same object.
		/// </summary>
		private Dictionary<int, User> _personRecordCache = new Dictionary<int, User>();
		/// <summary>
		/// Shared by all instances; an empty or whitespace value turns status filtering off, and
		/// single quotes are doubled before the value goes into a where clause.
		/// </summary>
		public static string ProgressStatusFilter { get; set; } = "";

		/// <summary>
		/// Returns the first column, ERPI_IntegrationID, of the first matching ERPIntegrations
		/// record, or null when nothing matches; quotes are doubled, so O'Brien becomes 'O''Brien'
		/// in the clause.
		/// </summary>
		public int? GetCompanyId(string companyName, WebService service)
        {
            var queryResult = service.queryrecord("ERPI_IntegrationID,ERPI_CompanyName", string.Format("ERPI_CompanyName='{0}'", companyName?.Replace("'", "''")), "ERPIntegrations", "");

            if (HasRecords(queryResult))
                return Convert.ToInt32(queryResult.records[0].records[0].value);

            return null;
        }

        /// <summary>
        /// Matches the foreign id column against accountId and Acc_intid against companyId, and
        /// returns Acc_AccountID (column 0) of the first match or null.
        /// </summary>
        public int?  GetAccountId(int companyId, int accountId, WebService service)
        {
            var where = string.Format("Acc_intforeignid={0} AND Acc_intid={1}", accountId, companyId);

            var columnList = "Acc_AccountID,Acc_Name";

            var queryResult = service.queryrecord(columnList, where, "Account", "");

			return HasRecords(queryResult) && queryResult.records.Length > 0 ? CrmSupport.Utility.ConvertToInteger(queryResult.records[0].records[0].value) : (int?)null;
		}
		
        /// <summary>
        /// The reverse of GetAccountId: from a CRM Acc_AccountID it returns the third requested
        /// column, Acc_intforeignId, so index 2 must stay aligned with the order in columnList.
        /// </summary>
        public int? GetSageAccountId(int  crmAccountId, int companyId, WebService service)
        {
            var where = string.Format("Acc_AccountID={0} AND Acc_intid={1}", crmAccountId, companyId);

            var columnList = "Acc_AccountID,Acc_Name,Acc_intforeignId";

            var queryResult = service.queryrecord(columnList, where, "Account", "");

			return HasRecords(queryResult) && queryResult.records.Length > 0 ? CrmSupport.Utility.ConvertToInteger(queryResult.records[0].records[2].value) : (int?)null;
		}

        /// <summary>
        /// The status fragment starts with AND so it can follow the account condition; with no
        /// filter the clause is just the account condition.
        /// </summary>
        public List<OpportunityDTO> GetOpportunities(int crmAccountId, WebService service)
        {
            var primaryAccountId = $"Oppo_PrimaryAccountId={crmAccountId} {GetProgressStatusFilterQuery()} ";
            return GetOpportunitiesInternal(primaryAccountId, service);
        }

	    /// <summary>
	    /// Gives a fragment for appending to an existing condition, e.g. filter Open yields " AND
	    /// oppo_status = 'Open'".
	    /// </summary>
	    private string GetProgressStatusFilterQuery()
	    {
		    if (string.IsNullOrWhiteSpace(ProgressStatusFilter))
			    return string.Empty;

		    return " AND oppo_status = '" + ProgressStatusFilter.Replace("'", "''") + "'";
	    }

	    /// <summary>
	    /// With no account condition the status test is built without the leading AND, and an empty
	    /// where string is passed when no filter is set.
	    /// </summary>
	    public List<OpportunityDTO> GetOpportunities(WebService service)
        {
	        var where = !string.IsNullOrWhiteSpace(ProgressStatusFilter)
		        ? $"oppo_status = '{ProgressStatusFilter.Replace("'", "''")}'"
		        : string.Empty;
			return GetOpportunitiesInternal(where, service);
        }

        public OpportunityDTO GetOpportunity( int id, WebService service)
        {
            var where = $"Oppo_OpportunityId={id} {GetProgressStatusFilterQuery()}";
            var oppos = GetOpportunitiesInternal(where, service);
            return oppos != null && oppos.Count > 0 ? oppos[0] : null;
        }

		/// <summary>
		/// Same lookup as GetOpportunity but ignores ProgressStatusFilter, so the opportunity is
		/// found whatever its status.
		/// </summary>
		public OpportunityDTO GetOpportunityWithoutStatus(int id, WebService service)
		{
			var where = $"Oppo_OpportunityId={id}";
			var oppos = GetOpportunitiesInternal(where, service);
			return oppos != null && oppos.Count > 0 ? oppos[0] : null;
		}

		/// <summary>
		/// Lazily loaded caches behind GetUsers and GetTeams; setting _users to null makes the next
		/// GetUsers call reload the full user list.
		/// </summary>
		private List<users> _users;
        private List<CodeAndNameDTO> _channels;

		private List<OpportunityDTO> GetOpportunitiesInternal(string query, WebService service)
		{
			var opportunites = new List<OpportunityDTO>();
			queryrecordresult queryResult = null;

			// Values are read by position in this order: 0 id, 1 account, 3 person, 4 assigned
			// user, 5 description, 6 opened, 8 territory, 9 channel, 10 status; positions 2 and 7
			// are fetched but not read.
			var fields =
				"Oppo_OpportunityId,Oppo_PrimaryAccountId,Oppo_PrimaryCompanyId, Oppo_PrimaryPersonId, Oppo_AssignedUserId, Oppo_Description," +
				"Oppo_Opened, Oppo_CustomerRef, Oppo_SecTerr,Oppo_ChannelId, Oppo_Status";

			// The first pass calls queryrecord and later passes call nextqueryrecord on the same
			// service, looping while the latest result reports more rows.
			do
			{
				if (queryResult == null)
					queryResult = service.queryrecord(fields, query, "Opportunity", "");
				else
					queryResult = service.nextqueryrecord();

				if (queryResult != null && queryResult.records != null)
				{
					foreach (var record in queryResult.records)
					{
						var opporunity = new OpportunityDTO();

						opporunity.OpportunityId = CrmSupport.Utility.ConvertToInteger(record.records[0].value).Value;
						opporunity.AccountId = CrmSupport.Utility.ConverToInteger(record.records[1].value, 0);
						opporunity.Person.Id = CrmSupport.Utility.ConverToInteger(record.records[3].value, new[] { 0 });
						opporunity.Assigned.Id = CrmSupport.Utility.ConverToInteger(record.records[4].value, new[] { 0 });
						opporunity.Description = record.records[5].value;
						opporunity.DateOpened = CrmSupport.Utility.ConverToDate(record.records[6].value);
						opporunity.Territory = record.records[8].value;
						opporunity.ChannelId = CrmSupport.Utility.ConverToInteger(record.records[9].value, new[] { 0 });
						opporunity.Status = record.records[10].value;

						opportunites.Add(opporunity);
					}
				}
			}
			while (queryResult.more);
			
			const string personQuery = "Pers_PersonId={0}";
			foreach (var opportunity in opportunites)
			{
				if (opportunity.Assigned.Id.HasValue)
				{
					// A miss against the cached user list clears the cache and reloads it once, so
					// users added since the first load are found; if the id is still missing, that
					// user is fetched alone and appended to the list.
					var user = GetUsers(service).FirstOrDefault(u => u.userid == (opportunity.Assigned.Id));

					if (user == null)
					{
						_users = null;

						user = GetUsers(service).FirstOrDefault(u => u.userid == (opportunity.Assigned.Id));
					}

					if (user != null)
					{
						opportunity.Assigned.FirstName = user.firstname;
						opportunity.Assigned.LastName = user.lastname;
					}
					else
					{
						var crmUser = this.GetUser(service, opportunity.Assigned.Id.Value);
						if (crmUser != null)
						{
							if (_users != null)
								_users.Add(crmUser);

							opportunity.Assigned.FirstName = crmUser.firstname;
							opportunity.Assigned.LastName = crmUser.lastname;
						}
					}
				}

				// Each distinct person id is queried at most once per helper instance, and a cache
				// hit replaces the opportunity's Person with the shared cached object; a person
				// query that returns no records is not cached and is repeated next time.
				if (opportunity.Person.Id.HasValue)
					if (!_personRecordCache.ContainsKey(opportunity.Person.Id.Value))
					{
						var personQueryResult = service.queryrecord("Pers_PersonId,Pers_FirstName,Pers_LastName", string.Format(personQuery, opportunity.Person.Id), "Person", "");
						if (personQueryResult.records != null && personQueryResult.records.Count() > 0)
						{
							opportunity.Person.FirstName = personQueryResult.records[0].records[1].value;
							opportunity.Person.LastName = personQueryResult.records[0].records[2].value;
							_personRecordCache.Add(opportunity.Person.Id.Value, opportunity.Person);
						}
					}
					else
					{
						opportunity.Person = _personRecordCache[opportunity.Person.Id.Value];
					}

				// Channel id 0 counts as no channel; channel codes are converted with
				// Conversions.ToInteger so they can be compared with the numeric id.
				if (opportunity.ChannelId.HasValue)
					if (opportunity.ChannelId.Value != 0 && GetTeams(service).FirstOrDefault(x => Conversions.ToInteger(x.Code) == (opportunity.ChannelId)) != null)
						opportunity.ChannelDescription = GetTeams(service).FirstOrDefault(x => Conversions.ToInteger(x.Code) == (opportunity.ChannelId)).Name;
			}

			return opportunites;
		}

		/// <summary>
		/// The first call loads every user with an empty where clause; the same list is returned
		/// until _users is reset.
		/// </summary>
		private List<users> GetUsers(WebService service)
        {
            if (_users == null)
            {
                _users = new List<users>();
                foreach (var record in service.query(string.Empty, "Users").records)
                    _users.Add((users)record);
            }

            return _users;
        }

        /// <summary>
        /// Fetches a single user by id; used when that id is absent from the full user list.
        /// </summary>
        private users GetUser(WebService service, int userId)
        {
            var result = service.queryentity(userId, "Users");

            if (result != null && result.records != null)
                return (users)result.records;

            return null;
        }

        /// <summary>
        /// Channels are loaded once per instance as code (Chan_ChannelId) and name
        /// (Chan_Description) pairs, and later calls return the same list.
        /// </summary>
        public List<CodeAndNameDTO> GetTeams(WebService service)
        {
            if (_channels == null)
            {
                var queryResult = service.queryrecord("Chan_ChannelId,Chan_Description", "", "Channel", "");

                _channels = new List<CodeAndNameDTO>();

                foreach (var record in queryResult.records)
                    _channels.Add(new CodeAndNameDTO(record.records[0].value, record.records[1].value));
            }

            return _channels;
        }

        /// <summary>
        /// True when an opportunity with this id belongs to the account and, if
        /// ProgressStatusFilter is set, also has that status.
        /// </summary>
        public bool IsValidOpportunityId(int accountId, int opportunityId, WebService service)
        {
            var where = $"Oppo_OpportunityId={opportunityId} AND Oppo_PrimaryAccountId={accountId} {GetProgressStatusFilterQuery()}";
            var queryResult = service.query(where, "Opportunity");

            return queryResult != null && queryResult.records != null && queryResult.records.Count() > 0;
        }

        /// <summary>
        /// Ignores ProgressStatusFilter, unlike most opportunity lookups here, and reads the
        /// description from the typed opportunity record.
        /// </summary>
        public string GetOpportunityDescription(int opportunityId, WebService service)
        {
            var where = string.Format("Oppo_OpportunityId={0}", opportunityId);
            var queryResult = service.query(where, "Opportunity");

            return queryResult != null && queryResult.records != null && queryResult.records.Count() > 0
                ? ((opportunity)queryResult.records[0]).description
                : null;
        }

		/// <summary>
		/// A records array of length zero counts as having no records.
		/// </summary>
		public bool HasRecords(queryrecordresult queryResult)
		{
			return queryResult != null && queryResult.records != null && queryResult.records.Count() > 0;
        }
	}
}
