/*
 * Reads CRM data over the SOAP web service for accounts, opportunities, users and channels,
 * building filter strings and reading result columns by position. Opportunity queries go through
 * GetOpportunitiesInternal, which pages through the results and then fills in assigned user names,
 * person names and channel descriptions from lookups. Users and channels are fetched once per
 * instance and kept, and the user list is refetched once when an id is not found. Person names are
 * kept in a dictionary keyed by person id. The static ProgressStatusFilter is shared by all
 * instances; when it is not blank, it adds a status condition to most opportunity queries.
 */
namespace Prilelia.Sage200.Finance.Server.CrmSupport
{
    using System.Collections.Generic;
    using System.Linq;
    using static Sage.Accounting.Application;

    using Prilelia.DTO.Base;
    using Prilelia.Sage200.Finance.Types;
    using Prilelia.Sage200.CrmService;

    using Microsoft.VisualBasic.CompilerServices;


    /// <summary>
    /// A request helper to be used when accessing CRM data through the web service. This means that SOAP calls need to be made
    /// and there is no database object to use such as session, query, record.
    /// </summary>
    public class CrmConnectorServiceRequestHelper : IServiceRequestHelper
    {
        /// <summary>
        /// Cached Users and Channel tables; null means they have not been fetched yet.
        /// </summary>
        private List<users> _users;
        private List<CodeAndNameDTO> _channels;

        /// <summary>
        /// Person details by CRM person id, filled on first lookup and kept for the life of the
        /// instance.
        /// </summary>
        private readonly Dictionary<int, Prilelia.Sage200.Finance.Types.User> _personRecordCache = new Dictionary<int, Prilelia.Sage200.Finance.Types.User>();

        public static string ProgressStatusFilter { get; set; } = "";

        public int? GetCompanyId(string companyName, WebService service)
        {
            // The result is the number of the active Sage company, whatever name is passed.
            return StaticActiveCompany.Number;
        }

        public int? GetAccountId(int companyId, int accountId, WebService service)
        {
            string filter = string.Format("comp_s200_customeraccount={0} AND comp_s200_companyId={1}", accountId, companyId);
            string fields = "Comp_CompanyId,Comp_Name";
            var queryResult = service.queryrecord(fields, filter, "Company", "");

            if (HasRecords(queryResult) && queryResult.records.Length > 0)
            {
                // Index 0 follows the fields string, so this is Comp_CompanyId, the CRM id of the
                // matching company. A value that does not parse gives null.
                return Utility.ConvertToInteger(queryResult.records[0].records[0].value);
            }

            return null;
        }

        public int? GetSageAccountId(int crmAccountId, int companyId, WebService service)
        {
            string filter = string.Format("Comp_CompanyId={0} AND comp_s200_companyId={1}", crmAccountId, companyId);
            string fields = "Comp_CompanyId,Comp_Name,comp_s200_customeraccount";
            var queryResult = service.queryrecord(fields, filter, "Company", "");

            if (HasRecords(queryResult) && queryResult.records.Length > 0)
            {
                // Index 2 is comp_s200_customeraccount, the Sage account number stored on the CRM
                // company.
                return Utility.ConvertToInteger(queryResult.records[0].records[2].value);
            }

            return null;
        }

        /// <summary>
        /// Gets the CRM opportunity list and returns the raw data for the date created, the owner's name, the campaign
        /// used (channel) and the opportunity description.
        /// </summary>
        /// <returns>A list of fetched opporutnities.</returns>
        public List<OpportunityDTO> GetOpportunities(int crmAccountId, WebService service)
        {
            //Opportunities for a specified account
            var query = string.Format("Oppo_PrimaryCompanyId={0} {1} ", crmAccountId, GetProgressStatusFilterQuery());

            return GetOpportunitiesInternal(query, service);
        }

        private string GetProgressStatusFilterQuery()
        {
            if (string.IsNullOrWhiteSpace(ProgressStatusFilter))
            {
                return string.Empty;
            }

            // The result begins with AND so it can be appended to another condition. Single quotes
            // in the filter are doubled so the value stays inside the quoted literal, e.g. Won't
            // becomes 'Won''t'.
            return " AND oppo_status = '" + ProgressStatusFilter.Replace("'", "''") + "'";
        }

        public List<OpportunityDTO> GetOpportunities(WebService service)
        {
            // Here the status condition is the whole query, so it has no leading AND. When the
            // filter is blank, the query is empty.
            string query = !string.IsNullOrWhiteSpace(ProgressStatusFilter) ? "oppo_status = '" + ProgressStatusFilter.Replace("'", "''") + "'" : string.Empty;
            return GetOpportunitiesInternal(query, service);
        }

        public OpportunityDTO GetOpportunity(int id, WebService service)
        {
            var query = string.Format("Oppo_OpportunityId={0} {1}", id, GetProgressStatusFilterQuery());
            var opportunityList = GetOpportunitiesInternal(query, service);
            if (opportunityList != null && opportunityList.Count > 0)
            {
                return opportunityList[0];
            }

            return null;
        }

        /// <summary>
        /// Same as GetOpportunity but without the status condition, so the opportunity is found
        /// whatever its status.
        /// </summary>
        public OpportunityDTO GetOpportunityWithoutStatus(int id, WebService service)
        {
            var query = string.Format("Oppo_OpportunityId={0}", id);
            var opportunityList = GetOpportunitiesInternal(query, service);
            if (opportunityList != null && opportunityList.Count > 0)
            {
                return opportunityList[0];
            }

            return null;
        }

        private List<OpportunityDTO> GetOpportunitiesInternal(string query, WebService service)
        {
            var opportunities = new List<OpportunityDTO>();

            queryrecordresult queryResult = null;
            // Positions in this list are the indexes read below: 0 id, 2 company, 3 person, 4
            // assigned user, 5 description, 6 opened date, 8 territory, 9 channel, 10 status.
            string fields = "Oppo_OpportunityId,Oppo_PrimaryAccountId,Oppo_PrimaryCompanyId, Oppo_PrimaryPersonId, Oppo_AssignedUserId, Oppo_Description,"
                          + "Oppo_Opened, Oppo_CustomerRef, Oppo_SecTerr,Oppo_ChannelId, Oppo_Status";

            //Keep requesting until the server tell us that no more records
            do
            {
                // The first pass runs the query. Later passes call nextqueryrecord to fetch the
                // next page while the previous result reported more.
                if (queryResult == null)
                {
                    queryResult = service.queryrecord(fields, query, "Opportunity", "");
                }
                else
                {
                    queryResult = service.nextqueryrecord();
                }

                if (queryResult?.records != null)
                {
                    foreach (crmrecord record in queryResult.records)
                    {
                        var opportunity = new OpportunityDTO();
                        // Value is read without a check, so an id that does not parse throws
                        // InvalidOperationException.
                        opportunity.OpportunityId = Utility.ConvertToInteger(record.records[0].value).Value;
                        // A company id that does not parse becomes 0. Person, user and channel ids
                        // that are 0 or do not parse become null through the ignore list.
                        opportunity.AccountId = Utility.ConverToInteger(record.records[2].value, 0);
                        opportunity.Person.Id = Utility.ConverToInteger(record.records[3].value, new[] { 0 });
                        opportunity.Assigned.Id = Utility.ConverToInteger(record.records[4].value, new[] { 0 });
                        opportunity.Description = record.records[5].value;
                        opportunity.DateOpened = Utility.ConverToDate(record.records[6].value);
                        opportunity.Territory = record.records[8].value; //Oppo_SecTerr
                        opportunity.ChannelId = Utility.ConverToInteger(record.records[9].value, new[] { 0 }); //Oppo_ChannelId
                        opportunity.Status = record.records[10].value; //oppo_status
                        opportunities.Add(opportunity);
                    }
                }
            }
            while (queryResult.more);

            const string personQueryFilter = "Pers_PersonId={0}";

            foreach (var opportunity in opportunities)
            {
                if (opportunity.Assigned.Id.HasValue)
                {
                    // Users are matched by userid. A miss clears the cache and fetches once more,
                    // so a user added after the first fetch is still found.
                    users user = GetUsers(service).FirstOrDefault(u => u.userid == opportunity.Assigned.Id);
                    if (user == null)
                    {
                        //Just incase a user has been added since our cached list was created
                        _users = null;

                        user = GetUsers(service).FirstOrDefault(u => u.userid == opportunity.Assigned.Id);
                    }

                    if (user != null)
                    {
                        opportunity.Assigned.FirstName = user.firstname;
                        opportunity.Assigned.LastName = user.lastname;
                    }
                }

                // Get from cache if available
                if (opportunity.Person.Id != null)
                {
                    // On a miss, the Person table is queried and the filled Person object is
                    // cached; if no record comes back, nothing is cached and the names stay unset.
                    // On a hit, the opportunity's Person is replaced by the cached object, so
                    // opportunities for the same person share one instance.
                    if (!_personRecordCache.ContainsKey(opportunity.Person.Id.Value))
                    {
                        queryResult = service.queryrecord(
                            "Pers_PersonId,Pers_FirstName,Pers_LastName",
                            string.Format(personQueryFilter, opportunity.Person.Id),
                            "Person",
                            "");

                        if (queryResult.records != null && queryResult.records.Count() > 0)
                        {
                            opportunity.Person.FirstName = queryResult.records[0].records[1].value;
                            opportunity.Person.LastName = queryResult.records[0].records[2].value;
                            _personRecordCache.Add(opportunity.Person.Id.Value, opportunity.Person);
                        }
                    }
                    else
                    {
                        opportunity.Person = _personRecordCache[opportunity.Person.Id.Value];
                    }
                }

                if (opportunity.ChannelId.HasValue)
                {
                    // Channel codes are converted with the Visual Basic ToInteger before
                    // comparing. When no channel matches, ChannelDescription is left unset.
                    if (opportunity.ChannelId.Value != 0 && GetTeams(service).FirstOrDefault(x => Conversions.ToInteger(x.Code) == opportunity.ChannelId.Value) != null)
                    {
                        opportunity.ChannelDescription = GetTeams(service).FirstOrDefault(x => Conversions.ToInteger(x.Code) == opportunity.ChannelId.Value).Name;
                    }
                }
            }

            return opportunities;
        }

        private List<users> GetUsers(WebService service)
        {
            if (_users == null)
            {
                _users = new List<users>();
                // Each record of the unfiltered Users query is cast to the users type.
                foreach (ewarebase record in service.query(string.Empty, "Users").records)
                {
                    _users.Add((users)record);
                }
            }

            return _users;
        }

        public List<CodeAndNameDTO> GetTeams(WebService service)
        {
            if (_channels == null)
            {
                // An empty filter fetches every channel. Each becomes a code of Chan_ChannelId and
                // a name of Chan_Description.
                var queryResult = service.queryrecord("Chan_ChannelId,Chan_Description", "", "Channel", "");                
                _channels = new List<CodeAndNameDTO>();
                foreach (crmrecord record in queryResult.records)
                {
                    _channels.Add(new CodeAndNameDTO(record.records[0].value, record.records[1].value));
                }
            }

            return _channels;
        }

        public bool IsValidOpportunityId(int accountId, int opportunityId, WebService service)
        {
            string query = string.Format(
                "Oppo_OpportunityId={0} AND Oppo_PrimaryCompanyId={1} {2}",
                opportunityId,
                accountId,
                GetProgressStatusFilterQuery());

            // The id counts as valid only when it belongs to the given CRM company and, when a
            // status filter is set, has that status.
            queryresult queryResult = service.query(query, "Opportunity");

            return queryResult != null && queryResult.records != null && queryResult.records.Count() > 0;
        }

        public string GetOpportunityDescription(int opportunityId, WebService service)
        {
            // No status condition is applied, so the description is returned for an opportunity of
            // any status. The result is null when none is found.
            var query = $"Oppo_OpportunityId={opportunityId}";

            var queryResult = service.query(query, "Opportunity");
            if (queryResult != null && queryResult.records != null && queryResult.records.Count() > 0)
            {
                return ((opportunity)queryResult.records[0]).description;
            }

            return null;
        }

        public bool HasRecords(queryrecordresult queryResult)
        {
            // True only when there is a result holding at least one record.
            return queryResult != null && queryResult.records != null && queryResult.records.Count() > 0;
        }
    }
}
