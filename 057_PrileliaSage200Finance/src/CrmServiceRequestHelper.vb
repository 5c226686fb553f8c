' Looks up CRM records through a CRM WebService and maps them for the Sage 200 finance side:
' integration ids by company name, account ids in both directions, opportunities and their channel
' list. Opportunity reads share one paged query routine, which then fills in assigned-user names,
' contact person names and channel descriptions. The names and channels come from lookups cached
' on the instance. The shared ProgressStatusFilter adds a status condition to most opportunity
' queries, except GetOpportunityWithoutStatus and GetOpportunityDescription. Reusing one instance
' saves repeat lookups, but cached users are reloaded only on a miss and channels are never
' reloaded.
Imports System.Linq
Imports System.Runtime.InteropServices
Imports Prilelia.API.Framework.Optional.Web
Imports Prilelia.DTO.Base
Imports Prilelia.Sage200.CrmService
Imports Prilelia.Sage200.Finance.CrmSupport
Imports Prilelia.Sage200.Finance.Types
Imports Prilelia.Sage200.Helpers

Public Class CrmServiceRequestHelper
    Implements IServiceRequestHelper

    ''' <summary>
    ''' Shared by every instance. A blank or whitespace value means no status condition. Otherwise
    ''' single quotes are doubled before the value is put into a where clause.
    ''' </summary>
    Public Shared Property ProgressStatusFilter As String = ""

    ''' <summary>
    ''' Person lookups keyed by person id, kept for the life of the instance. An id is added only
    ''' when the Person query returns a row, so ids with no row are queried again on each use.
    ''' </summary>
    Private _personRecordCache As Dictionary(Of Integer, User) = New Dictionary(Of Integer, User)()
    ''' <summary>
    ''' Loaded on demand by GetUsers. GetOpportunitiesInternal sets it to Nothing to force one
    ''' reload when an assigned user id is not found.
    ''' </summary>
    Private _users As List(Of users)
    ''' <summary>
    ''' Filled once by GetTeams and not refreshed afterwards.
    ''' </summary>
    Private _channels As List(Of CodeAndNameDTO)
    '
    'Get a company from CRM
    '
    Public Function GetCompanyId(ByVal companyName As String, ByVal service As WebService) As Integer? Implements IServiceRequestHelper.GetCompanyId
        Dim result As Integer?
        ' A null name is treated as empty and quotes are doubled, so O'Brien becomes
        ' ERPI_CompanyName='O''Brien'. The first field of the first row is ERPI_IntegrationID,
        ' because it comes first in the field list.
        Dim queryResult As queryrecordresult = service.queryrecord("ERPI_IntegrationID,ERPI_CompanyName", String.Format("ERPI_CompanyName='{0}'", If(companyName, String.Empty).Replace("'", "''")), "ERPIntegrations", String.Empty)

        If HasRecords(queryResult) Then
            'record found so get first record and integration id
            result = Convert.ToInt32(queryResult.records(0).records(0).value)
        Else
            'no record found
            result = Nothing
        End If

        Return result
    End Function
    '
    'Get an Account from CRM
    '
    Public Function GetAccountId(ByVal companyId As Integer, ByVal accountId As Integer, ByVal service As WebService) As Integer? Implements IServiceRequestHelper.GetAccountId
        Dim result As Integer?
        Dim queryResult As queryrecordresult

        ' accountId is matched against the foreign id column and companyId against the integration
        ' id. The method returns the CRM Acc_AccountID, the first field requested.
        Dim acc_where As String = String.Format("Acc_intforeignid={0} AND Acc_intid={1}", accountId, companyId)
        Dim acc_fields As String = "Acc_AccountID,Acc_Name"

        queryResult = service.queryrecord(acc_fields, acc_where, "Account", String.Empty)

        If HasRecords(queryResult) AndAlso queryResult.records.Length() > 0 Then
            result = CrmSupport.Utility.ConverToInteger(queryResult.records(0).records(0).value)
        Else
            result = Nothing
        End If

        Return result
    End Function

    Public Function GetSageAccountId(crmAccountId As Integer, companyId As Integer, service As WebService) As Integer? Implements IServiceRequestHelper.GetSageAccountId

        Dim result As Integer?
        Dim queryResult As queryrecordresult

        ' Reverse of GetAccountId: it starts from the CRM account id and integration id, and the
        ' foreign id is read back from the third requested field.
        Dim acc_where As String = String.Format("Acc_AccountID={0} AND Acc_intid={1}", crmAccountId, companyId)
        Dim acc_fields As String = "Acc_AccountID,Acc_Name,Acc_intforeignId"

        queryResult = service.queryrecord(acc_fields, acc_where, "Account", String.Empty)

        If HasRecords(queryResult) AndAlso queryResult.records.Length() > 0 Then
            result = CrmSupport.Utility.ConverToInteger(queryResult.records(0).records(2).value) '3rd field is account id
        Else
            result = Nothing
        End If

        Return result
    End Function

    '
    'Get all Opportunities for an account
    '
    Public Function GetOpportunities(crmAccountId As Integer, service As WebService) As List(Of OpportunityDTO) Implements IServiceRequestHelper.GetOpportunities

        ' The status clause starts with AND so it can follow the account condition. For example,
        ' account 12 with filter Open gives "Oppo_PrimaryAccountId=12  AND oppo_status = 'Open' ".
        Dim opportunityWhere As String = String.Format("Oppo_PrimaryAccountId={0} {1} ", crmAccountId, GetProgressStatusFilterQuery())

        Return GetOpportunitiesInternal(opportunityWhere, service)
    End Function

    ''' <summary>
    ''' Returns a fragment meant to be appended after an existing condition, or an empty string when
    ''' no filter is set.
    ''' </summary>
    Private Function GetProgressStatusFilterQuery() As String
        If String.IsNullOrWhiteSpace(ProgressStatusFilter) Then
            Return String.Empty
        Else
            Return String.Format(" AND oppo_status = '{0}'", ProgressStatusFilter.Replace("'", "''"))
        End If
    End Function

    Public Function GetOpportunities(service As WebService) As List(Of OpportunityDTO) Implements IServiceRequestHelper.GetOpportunities
        ' Here the status test is the whole where clause, so it has no AND prefix. With no filter
        ' the clause is empty.
        Dim opportunityWhere As String = If(String.IsNullOrWhiteSpace(ProgressStatusFilter), String.Empty, String.Format("oppo_status = '{0}'", ProgressStatusFilter.Replace("'", "''")))
        Return GetOpportunitiesInternal(opportunityWhere, service)
    End Function

    Public Function GetOpportunity(id As Integer, ByVal service As WebService) As OpportunityDTO Implements IServiceRequestHelper.GetOpportunity
        ' Because of the status filter, an opportunity whose status differs from
        ' ProgressStatusFilter comes back as Nothing.
        Dim opportunityWhere As String = String.Format("Oppo_OpportunityId={0} {1}", id, GetProgressStatusFilterQuery())
        Dim opportunityLst As List(Of OpportunityDTO) = GetOpportunitiesInternal(opportunityWhere, service)

        If opportunityLst IsNot Nothing AndAlso opportunityLst.Count > 0 Then
            Return opportunityLst.Item(0)
        Else
            Return Nothing
        End If
    End Function

    Public Function GetOpportunityWithoutStatus(id As Integer, service As WebService) As OpportunityDTO Implements IServiceRequestHelper.GetOpportunityWithoutStatus
        ' Same as GetOpportunity but without the status condition.
        Dim opportunityWhere As String = String.Format("Oppo_OpportunityId={0}", id)
        Dim opportunityLst As List(Of OpportunityDTO) = GetOpportunitiesInternal(opportunityWhere, service)

        If opportunityLst IsNot Nothing AndAlso opportunityLst.Count > 0 Then
            Return opportunityLst.Item(0)
        Else
            Return Nothing
        End If
    End Function

    Private Function GetOpportunitiesInternal(query As String, ByVal service As WebService) As List(Of OpportunityDTO)
        Dim result As List(Of OpportunityDTO) = New List(Of OpportunityDTO)()
        Dim queryResult As queryrecordresult = Nothing

        ' The index reads below depend on this order: 0 id, 1 account, 3 person, 4 assigned, 5
        ' description, 6 opened, 8 territory, 9 channel, 10 status. Inserting or reordering a
        ' field shifts them.
        Dim fieldList As String = "Oppo_OpportunityId,Oppo_PrimaryAccountId,Oppo_PrimaryCompanyId, Oppo_PrimaryPersonId, Oppo_AssignedUserId, Oppo_Description,Oppo_Opened, Oppo_CustomerRef, Oppo_SecTerr,Oppo_ChannelId, Oppo_Status"

        Dim dt As OpportunityDTO
        Dim rec As crmrecord

        ' The first pass runs the query and later passes fetch the next page with nextqueryrecord,
        ' until the result reports no more rows.
        Do
            If queryResult Is Nothing Then
                queryResult = service.queryrecord(fieldList, query, "Opportunity", String.Empty)
            Else
                queryResult = service.nextqueryrecord
            End If

            If queryResult IsNot Nothing AndAlso queryResult.records IsNot Nothing Then

                For Each rec In queryResult.records
                    dt = New OpportunityDTO()
                    With rec
                        dt.OpportunityId = CrmSupport.Utility.ConverToInteger(.records(0).value)
                        dt.AccountId = CrmSupport.Utility.ConverToInteger(.records(1).value, 0)

                        dt.Person.Id = CrmSupport.Utility.ConverToInteger(.records(3).value, {0})
                        dt.Assigned.Id = CrmSupport.Utility.ConverToInteger(.records(4).value, {0})
                        dt.Description = .records(5).value
                        dt.DateOpened = CrmSupport.Utility.ConverToDate(.records(6).value)
                        dt.Territory = .records(8).value
                        dt.ChannelId = CrmSupport.Utility.ConverToInteger(.records(9).value, {0})
                        dt.Status = .records(10).value
                    End With
                    result.Add(dt)
                Next

            End If
        Loop While queryResult.more

        ' Get Assigned and Account person names for the relavant users and the person names.
        Dim personQuery = "Pers_PersonId={0}"
        ' Second pass: enriches each collected opportunity with names, using the caches to avoid
        ' one service call per row.
        For Each item In result

            ' Get the Assigned user name
            If item.Assigned.Id.HasValue Then
                ' Lookup order is the cached user list, then one full reload of that list, then a
                ' single-entity query. A user found by that last query is appended to the cache.
                Dim user As users = GetUsers(service).FirstOrDefault(Function(u) u.userid = item.Assigned.Id)
                If user Is Nothing Then
                    _users = Nothing
                    user = GetUsers(service).FirstOrDefault(Function(u) u.userid = item.Assigned.Id)
                End If

                If user IsNot Nothing Then
                    item.Assigned.FirstName = user.firstname
                    item.Assigned.LastName = user.lastname
                Else
                    user = GetUser(service, item.Assigned.Id)


                    If user IsNot Nothing Then
                        If _users IsNot Nothing Then
                            _users.Add(user)
                        End If

                        item.Assigned.FirstName = user.firstname
                        item.Assigned.LastName = user.lastname
                    End If
                End If
            End If

            ' Get the account person name
            If item.Person.Id.HasValue Then
                ' On a cache hit, item.Person is replaced by the cached entry. On a miss, the
                ' first and last names come from fields 1 and 2 of the Person query.
                If _personRecordCache.ContainsKey(item.Person.Id.Value) = False Then
                    Dim personQueryResult = service.queryrecord("Pers_PersonId,Pers_FirstName,Pers_LastName", String.Format(personQuery, item.Person.Id), "Person", String.Empty)

                    If personQueryResult.records IsNot Nothing AndAlso personQueryResult.records.Count > 0 Then
                        item.Person.FirstName = personQueryResult.records(0).records(1).value
                        item.Person.LastName = personQueryResult.records(0).records(2).value
                        _personRecordCache.Add(item.Person.Id.Value, item.Person)
                    End If
                Else
                    item.Person = _personRecordCache.Item(item.Person.Id.Value)
                End If
            End If

            ' Get the ChannelDescription
            If item.ChannelId IsNot Nothing AndAlso item.ChannelId.Value <> 0 AndAlso GetTeams(service).FirstOrDefault(Function(x) CInt(x.Code) = item.ChannelId.Value) IsNot Nothing Then
                item.ChannelDescription = GetTeams(service).FirstOrDefault(Function(x) CInt(x.Code) = item.ChannelId.Value).Name
            End If

        Next

        Return result
    End Function

    ''' <summary>
    ''' An empty where clause with the Users table loads every returned user record, each cast from
    ''' ewarebase to users.
    ''' </summary>
    Private Function GetUsers(ByVal service As WebService) As List(Of users)
        If _users Is Nothing Then
            _users = New List(Of users)

            Dim result As queryresult = service.query(String.Empty, "Users")
            Dim record As ewarebase
            For Each record In result.records
                _users.Add(CType(record, users))
            Next
        End If

        Return _users
    End Function

    Private Function GetUser(ByVal service As WebService, userId As Integer) As users
        ' Fetches one user by id. The returned records object is cast directly to users.
        Dim result As queryentityresult = service.queryentity(userId, "Users")
        If result IsNot Nothing AndAlso result.records IsNot Nothing Then
            Return CType(result.records, users)
        Else
            Return Nothing
        End If
    End Function

    Public Function GetTeams(ByVal service As WebService) As List(Of CodeAndNameDTO) Implements IServiceRequestHelper.GetTeams
        If _channels Is Nothing Then
            ' Code is Chan_ChannelId and Name is Chan_Description. The list is built only when
            ' _channels is Nothing, so the service is queried once per instance.
            Dim result As queryrecordresult = service.queryrecord("Chan_ChannelId,Chan_Description", String.Empty, "Channel", String.Empty)
            _channels = New List(Of CodeAndNameDTO)
            Dim record As crmrecord

            For Each record In result.records
                _channels.Add(New CodeAndNameDTO(record.records(0).value, record.records(1).value))
            Next
        End If

        Return _channels
    End Function

    Public Function IsValidOpportunityId(accountId As Integer, opportunityId As Integer, ByVal service As WebService) As Boolean Implements IServiceRequestHelper.IsValidOpportunityId
        ' True only when an opportunity with this id belongs to this primary account and also
        ' passes the current status filter.
        Dim opportunityWhere As String = String.Format("Oppo_OpportunityId={0} AND Oppo_PrimaryAccountId={1} {2}", opportunityId, accountId, GetProgressStatusFilterQuery())

        Dim result As queryresult = service.query(opportunityWhere, "Opportunity")
        Return (result IsNot Nothing AndAlso result.records IsNot Nothing AndAlso result.records.Count() > 0)
    End Function

    Public Function GetOpportunityDescription(opportunityId As Integer, ByVal service As WebService) As String Implements IServiceRequestHelper.GetOpportunityDescription
        Dim opportunityWhere As String = String.Format("Oppo_OpportunityId={0}", opportunityId)

        ' Ignores ProgressStatusFilter. It returns the description of the first matching
        ' opportunity, or Nothing when none matches.
        Dim result As queryresult = service.query(opportunityWhere, "Opportunity")
        If result IsNot Nothing AndAlso result.records IsNot Nothing AndAlso result.records.Count > 0 Then
            Dim opp As opportunity = CType(result.records(0), opportunity)
            Return opp.description
        End If

        Return Nothing
    End Function

    ' Extracted here because of possibility to become even more
    ' complicated
    Public Function HasRecords(queryResult As queryrecordresult) As Boolean Implements IServiceRequestHelper.HasRecords
        ' A null result, null records or an empty records array all count as no records.
        Return queryResult IsNot Nothing AndAlso queryResult.records IsNot Nothing AndAlso queryResult.records.Count > 0
    End Function
End Class
