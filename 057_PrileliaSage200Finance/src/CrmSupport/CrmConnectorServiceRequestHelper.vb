' Answers account and opportunity lookups against the CRM web service for the connector setup,
' turning query text into service calls and raw records into DTOs. Opportunity queries all funnel
' into GetOpportunitiesInternal, which pages through results and then fills in assigned user
' names, primary person names and channel descriptions. Users, channels and persons are held in
' per-instance caches, so one instance reuses earlier lookups until it is discarded.
' ProgressStatusFilter is shared by all instances and narrows most opportunity queries by status.
Imports Prilelia.DTO.Base

Namespace CrmSupport
    Public Class CrmConnectorServiceRequestHelper
        Implements IServiceRequestHelper

        ''' <summary>
        ''' True only when a result exists and holds at least one record; a null result or a null
        ''' records array both count as empty.
        ''' </summary>
        Public Function HasRecords(queryResult As CrmService.queryrecordresult) As Boolean Implements IServiceRequestHelper.HasRecords
            Return queryResult IsNot Nothing AndAlso queryResult.records IsNot Nothing AndAlso queryResult.records.Count > 0
        End Function


#Region "Constructor"

        ''' <summary>
        ''' Shared across every instance. Empty or whitespace means no status filter; otherwise
        ''' GetProgressStatusFilterQuery and the all-companies overload add an oppo_status equality
        ''' test using this text.
        ''' </summary>
        Public Shared Property ProgressStatusFilter As String = ""

#End Region

#Region "Member Data"

        ''' <summary>
        ''' Maps person id to the Person object filled in by GetOpportunitiesInternal. Entries are
        ''' only added, never removed, so names stay as first read for the life of the instance.
        ''' </summary>
        Private ReadOnly _personRecordCache As New Dictionary(Of Integer, Types.User)

        ''' <summary>
        ''' Loaded lazily on first use by GetUsers and GetTeams. _users is cleared and reloaded when
        ''' an assigned user is not found, while _channels is never reloaded.
        ''' </summary>
        Private _users As List(Of CrmService.users)
        Private _channels As List(Of CodeAndNameDTO)

#End Region


#Region "Methods"

        ''' <summary>
        ''' Both arguments are ignored; the result is always the number of the active Sage company.
        ''' </summary>
        Function GetCompanyId(companyName As String, service As CrmService.WebService) As Integer? _
            Implements IServiceRequestHelper.GetCompanyId
            'ignore the company in the function for Connector. 
            'as of Sage 200.2  for connector you can not have a Subsidiary company
            Return Sage.Accounting.Application.StaticActiveCompany.Number
        End Function

        Function GetAccountId(companyId As Integer, accountId As Integer, service As CrmService.WebService) As Integer? _
            Implements IServiceRequestHelper.GetAccountId
            ' Finds the CRM company whose Sage customer account and company id custom fields
            ' match, e.g. accountId 1001 and companyId 2 gives comp_s200_customeraccount=1001 AND
            ' comp_s200_companyId=2. The first record's first column, Comp_CompanyId, is returned,
            ' or Nothing when none match or it doesn't parse.
            Dim query = $"comp_s200_customeraccount={accountId} AND comp_s200_companyId={companyId}" ' company use custom field for connector
            Dim columns As String = "Comp_CompanyId,Comp_Name"
            Dim queryResult = service.queryrecord(columns, query, "Company", "")
            If HasRecords(queryResult) AndAlso queryResult.records.Length > 0 Then
                Return Utility.ConverToInteger(queryResult.records(0).records(0).value)
            End If
            Return Nothing
        End Function

        Function GetSageAccountId(crmAccountId As Integer, companyId As Integer, service As CrmService.WebService) As Integer? _
            Implements IServiceRequestHelper.GetSageAccountId
            ' Reverse of GetAccountId: looks up the CRM company by its own id and returns the
            ' third selected column, comp_s200_customeraccount, as an integer.
            Dim query As String = $"Comp_CompanyId={crmAccountId} AND comp_s200_companyId={companyId}"
            Dim columns As String = "Comp_CompanyId,Comp_Name,comp_s200_customeraccount"
            Dim queryResult = service.queryrecord(columns, query, "Company", "")
            If HasRecords(queryResult) AndAlso queryResult.records.Length > 0 Then
                Return Utility.ConverToInteger(queryResult.records(0).records(2).value)
            End If
            Return Nothing
        End Function


        ''' <summary>
        ''' get the opportunities for this CRM Company
        ''' </summary>
        ''' <param name="service"></param> a valid crm service 
        ''' <param name="crmAccountId"></param> the CRM account number of the company on the opportunity
        ''' <returns>Collection of opportunities</returns>
        Function GetOpportunities(crmAccountId As Integer,
                                  service As CrmService.WebService) _
            As List(Of Types.OpportunityDTO) Implements IServiceRequestHelper.GetOpportunities
            ' With filter Won and id 5 the query becomes Oppo_PrimaryCompanyId=5  AND oppo_status
            ' = 'Won' ; with no filter only the company test remains.
            Dim query As String = $"Oppo_PrimaryCompanyId={crmAccountId} {GetProgressStatusFilterQuery()} "
            Return GetOpportunitiesInternal(query, service)

        End Function

        Private Function GetProgressStatusFilterQuery() As String
            If String.IsNullOrWhiteSpace(ProgressStatusFilter) Then
                Return String.Empty
            End If
            ' Single quotes in the filter are doubled so the value stays one quoted literal, e.g.
            ' O'Neil becomes 'O''Neil'. The leading AND means the result must follow an existing
            ' condition.
            Return $" AND oppo_status = '{ProgressStatusFilter.Replace("'", "''")}'"
        End Function

        ''' <summary>
        ''' get the opportunities for all companies
        ''' </summary>
        ''' <param name="service"></param> a valid crm service 
        ''' <returns>Collection of opportunities</returns>
        Function GetOpportunities(service As CrmService.WebService) _
            As List(Of Types.OpportunityDTO) Implements IServiceRequestHelper.GetOpportunities

            ' No earlier condition exists here, so the status test is built without AND. With no
            ' filter the query stays empty and every opportunity is requested.
            Dim query As String = String.Empty
            If Not String.IsNullOrWhiteSpace(ProgressStatusFilter) Then
                query = $"oppo_status = '{ProgressStatusFilter.Replace("'", "''")}'"
            End If

            Return GetOpportunitiesInternal(query, service)
        End Function

        ''' <summary>
        ''' get ALL opportunities that match (this includes those that have not been won)
        ''' </summary>
        ''' <param name="id"></param>
        ''' <param name="service"></param>
        ''' <returns>the opportunity DTO, or Nothing if no match</returns>
        Function GetOpportunity(id As Integer, service As CrmService.WebService) As Types.OpportunityDTO _
            Implements IServiceRequestHelper.GetOpportunity
            ' Unlike GetOpportunityWithoutStatus, this applies the status filter, so an
            ' opportunity whose status differs from ProgressStatusFilter yields Nothing.
            Dim query As String = $"Oppo_OpportunityId={id} {GetProgressStatusFilterQuery()}"

            Dim opps = GetOpportunitiesInternal(query, service)
            If opps IsNot Nothing AndAlso opps.Count > 0 Then
                Return opps(0)
            End If
            Return Nothing
        End Function

        ''' <summary>
        ''' get ALL opportunities that match (this includes those that have not been won)
        ''' </summary>
        ''' <param name="id"></param>
        ''' <param name="service"></param>
        ''' <returns>the opportunity DTO, or Nothing if no match</returns>
        Function GetOpportunityWithoutStatus(id As Integer, service As CrmService.WebService) As Types.OpportunityDTO _
            Implements IServiceRequestHelper.GetOpportunityWithoutStatus
            Dim query As String = $"Oppo_OpportunityId={id}"
            Dim opps = GetOpportunitiesInternal(query, service)
            If opps IsNot Nothing AndAlso opps.Count > 0 Then
                Return opps(0)
            End If
            Return Nothing
        End Function

        ''' <summary>
        ''' Runs the query, converts every returned row to an OpportunityDTO, then enriches each DTO
        ''' with names from users, persons and channels. The caller's query text is passed straight
        ''' to the service.
        ''' </summary>
        Private Function GetOpportunitiesInternal(query As String, service As CrmService.WebService) _
            As List(Of Types.OpportunityDTO)

            Dim returnList As List(Of Types.OpportunityDTO) = New List(Of Types.OpportunityDTO)

            Dim queryResult As CrmService.queryrecordresult = Nothing

            'Call API
            Dim columnSelection As String = "Oppo_OpportunityId,Oppo_PrimaryAccountId,Oppo_PrimaryCompanyId, " &
                                            "Oppo_PrimaryPersonId, Oppo_AssignedUserId, Oppo_Description," &
                                            "Oppo_Opened, Oppo_CustomerRef, Oppo_SecTerr," &
                                            "Oppo_ChannelId, Oppo_Status"

            ' Values are read back by position in columnSelection: 0 id, 2 company, 3 person, 4
            ' assigned user, 5 description, 6 opened, 8 territory, 9 channel, 10 status.
            ' Reordering the column list means changing those indexes.
            Dim position As CrmService.crmrecord


            Dim opportunity As Types.OpportunityDTO

            ' The first pass issues queryrecord and later passes call nextqueryrecord, so results
            ' arrive in pages until the service reports no more.
            Do
                If queryResult Is Nothing Then
                    queryResult = service.queryrecord(columnSelection, query, "Opportunity", "")
                Else
                    queryResult = service.nextqueryrecord()
                End If
                If (queryResult IsNot Nothing AndAlso queryResult.records IsNot Nothing) Then
                    For Each crmPosition As CrmService.crmrecord In queryResult.records
                        opportunity = New Types.OpportunityDTO
                        position = crmPosition
                        ' The id must parse, since .Value on an empty Integer? raises an
                        ' exception. AccountId takes the primary company id, with 0 as fallback.
                        opportunity.OpportunityId = Utility.ConverToInteger(position.records(0).value).Value
                        opportunity.AccountId = Utility.ConverToInteger(position.records(2).value, 0)
                        'Opportunity's Person
                        opportunity.Person.Id = Utility.ConverToInteger(position.records(3).value, ignoreList:=New Integer() {0})    'avoid using the default value "0"
                        ' As with the person id just above, 0 or unparsable text gives Nothing,
                        ' which later skips the user lookup; the channel id below follows the same
                        ' rule.
                        opportunity.Assigned.Id = Utility.ConverToInteger(position.records(4).value, ignoreList:=New Integer() {0})   'avoid using the default value "0"
                        opportunity.Description = position.records(5).value
                        opportunity.DateOpened = Utility.ConverToDate(position.records(6).value)
                        opportunity.Territory = position.records(8).value
                        opportunity.ChannelId = Utility.ConverToInteger(position.records(9).value, ignoreList:=New Integer() {0})
                        opportunity.Status = position.records(10).value
                        position = Nothing
                        returnList.Add(opportunity)
                    Next
                End If
            Loop While queryResult.more
            ' Enrichment happens only after all pages are read, so the paging loop above makes no
            ' user, person or channel queries.
            Dim user As CrmService.users
            Dim personQueryResult As CrmService.queryrecordresult
            Dim personQueryString As String = "Pers_PersonId={0}"
            For Each opportunity In returnList
                'Get Assigned User
                If opportunity.Assigned.Id.HasValue Then
                    'The GetUsers call can only find active users
                    user = GetUsers(service).FirstOrDefault(Function(u) u.userid = opportunity.Assigned.Id)
                    ' A miss clears _users and reloads the full list once more before giving up. A
                    ' user still absent leaves the names unset.
                    If user Is Nothing Then
                        'in case the user existed then was marked inactive, we should check those too
                        _users = Nothing
                        user = GetUsers(service).FirstOrDefault(Function(u) u.userid = opportunity.Assigned.Id)

                    End If
                    If user IsNot Nothing Then
                        opportunity.Assigned.FirstName = user.firstname
                        opportunity.Assigned.LastName = user.lastname
                    End If
                End If
                ' Fetch the correct details for 'Primary person'
                If opportunity.Person.Id.HasValue Then
                    'save the Query by first looking at the cache
                    If Not _personRecordCache.ContainsKey(opportunity.Person.Id.Value) Then
                        ' Each uncached person costs one query, and the filled Person object
                        ' itself goes into the cache. A person with no record is not cached, so it
                        ' is queried again for the next opportunity that references it.
                        personQueryResult = service.queryrecord("Pers_PersonId,Pers_FirstName,Pers_LastName",
                                                                String.Format(personQueryString, opportunity.Person.Id),
                                                                "Person", "")
                        If personQueryResult.records IsNot Nothing AndAlso personQueryResult.records.Count > 0 Then
                            opportunity.Person.FirstName = personQueryResult.records(0).records(1).value
                            opportunity.Person.LastName = personQueryResult.records(0).records(2).value
                            _personRecordCache.Add(opportunity.Person.Id.Value, opportunity.Person)
                        End If
                    Else
                        ' On a hit the DTO's Person is replaced by the cached instance, so
                        ' opportunities with the same person share one object.
                        opportunity.Person = _personRecordCache(opportunity.Person.Id.Value)
                    End If
                End If
                'Get Team for Channel
                If opportunity.ChannelId.HasValue AndAlso opportunity.ChannelId.Value <> 0 Then
                    ' Team codes are strings converted with CInt for comparison with the channel
                    ' id; the list comes from the GetTeams cache.
                    Dim team = GetTeams(service).FirstOrDefault(Function(x) CInt(x.Code) = opportunity.ChannelId.Value)
                    If team IsNot Nothing Then
                        opportunity.ChannelDescription = GetTeams(service).FirstOrDefault(Function(x) CInt(x.Code) = opportunity.ChannelId.Value).Name 'Channel is stored as "Team"
                    End If
                End If
            Next
            Return returnList
        End Function

        ''' <summary>
        ''' Loads every user record once with an empty query, casting each to CrmService.users.
        ''' Later calls return the same list until GetOpportunitiesInternal clears it.
        ''' </summary>
        Private Function GetUsers(service As CrmService.WebService) As List(Of CrmService.users)

            If _users Is Nothing Then
                _users = New List(Of CrmService.users)
                Dim records = service.query(String.Empty, "Users").records
                For Each record In records
                    _users.Add(DirectCast(record, CrmService.users))
                Next
            End If
            Return _users
        End Function

        ''' <summary>
        ''' get the Teams from the the crm system
        ''' </summary>
        ''' <param name="service">a valid WebService</param>
        ''' <returns>the list of CodeAndNameDTO for all teams</returns>
        Public Function GetTeams(service As CrmService.WebService) As List(Of CodeAndNameDTO) _
            Implements IServiceRequestHelper.GetTeams
            ' Channels are fetched once with no where clause. Each becomes a CodeAndNameDTO of
            ' channel id and description, and the cached list is returned on later calls.
            If _channels Is Nothing Then
                Dim queryResult As CrmService.queryrecordresult =
                        service.queryrecord($"Chan_ChannelId,Chan_Description", "", "Channel", "")
                _channels = New List(Of CodeAndNameDTO)
                For Each crmChannel As CrmService.crmrecord In queryResult.records
                    _channels.Add(New CodeAndNameDTO(crmChannel.records(0).value, crmChannel.records(1).value))
                Next
            End If
            Return _channels
        End Function

        ''' <summary>
        ''' check if the Opportunity is valid for the customers account
        ''' </summary>
        '''<returns>TRUE - valid :: FALSE - invalid</returns>
        Function IsValidOpportunityId(accountId As Integer, opportunityId As Integer, service As CrmService.WebService) _
            As Boolean Implements IServiceRequestHelper.IsValidOpportunityId
            ' Uses the plain query call and only checks that something matched, with the status
            ' filter applied. An opportunity belonging to another company or status therefore
            ' returns False.
            Dim query As String = String.Format("Oppo_OpportunityId={0} AND Oppo_PrimaryCompanyId={1} {2}", opportunityId,
                                                accountId, GetProgressStatusFilterQuery())
            Dim queryResult As CrmService.queryresult = service.query(query, "Opportunity")
            Return queryResult IsNot Nothing AndAlso queryResult.records IsNot Nothing AndAlso queryResult.records.Count > 0
        End Function


        ''' <summary>
        ''' get the description for an opportunity
        ''' </summary>
        Function GetOpportunityDescription(opportunityId As Integer,
                                           service As CrmService.WebService) As String _
            Implements IServiceRequestHelper.GetOpportunityDescription
            Dim query As String = String.Format("Oppo_OpportunityId={0}", opportunityId)
            Dim queryResult As CrmService.queryresult = service.query(query, "Opportunity")
            If queryResult IsNot Nothing AndAlso queryResult.records IsNot Nothing AndAlso queryResult.records.Count > 0 Then
                ' The first match is cast to the typed opportunity record to read its description;
                ' the status filter is not applied here.
                Dim opportunity = DirectCast(queryResult.records(0), CrmService.opportunity)
                Return opportunity.description
            End If
            Return Nothing
        End Function


#End Region


    End Class
End Namespace
