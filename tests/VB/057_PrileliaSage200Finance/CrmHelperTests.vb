Imports System.IO
Imports Prilelia.CrmService.StandIn
Imports Prilelia.Sage200.Core
Imports Prilelia.Sage200.Finance.CrmSupport
Imports Prilelia.Sage200.Server.Types
Imports Tests.Sage200
Imports Xunit

Namespace Sage200Finance

    ' The Enterprise quotations' opportunity look-up through 057's CRM helper and 131's CRM
    ' service provider, against the CRM stand-in.
    Public Class CrmHelperTests
        Implements IDisposable

        Private ReadOnly _crm As New CrmServiceStandIn(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "CrmData.json"))

        Public Sub Dispose() Implements IDisposable.Dispose
            _crm.Dispose()
        End Sub

        <Fact>
        Public Sub TheCompanysAccountOpportunitiesComeWithTheirOwnersAndTeams()
            Dim provider As New CrmServiceProvider With {
                .CrmSettings = New CrmSettingsStore With {.Settings = New CRMSettingsDTO With {.URL = _crm.ServiceUrl, .UserName = "admin", .Password = "crm"}}}
            Dim helper As New Helper With {.CrmServiceProvider = provider}

            ' Each look-up uses the one service instance, which is disposed at the end of the
            ' block: the company id found by name gives the account id (with 1 as the second
            ' argument), and that gives the account's opportunities.
            Using instance = provider.ServiceInstanceProvider()
                Dim service = instance.GetInstance()
                Dim companyId = helper.GetCompanyId("Prilelia Demo Ltd", service)
                Dim accountId = helper.GetAccountId(companyId.Value, 1, service)
                ' The assertions below compare sequences in order, so the opportunities are sorted
                ' by id first.
                Dim opportunities = helper.GetOpportunities(accountId.Value, service).OrderBy(Function(o) o.OpportunityId).ToList()

                Assert.Equal(10, accountId)
                Assert.Equal({1001, 1002}, opportunities.Select(Function(o) o.OpportunityId))
                Assert.Equal({"Alex Seller", "Jo Buyer"}, opportunities.Select(Function(o) o.Assigned.FullName))
                Assert.Equal({"Direct Sales", "Trade Counter"}, opportunities.Select(Function(o) o.ChannelDescription))
                ' 1003 is not one of the account's two opportunities, so it must be rejected.
                Assert.False(helper.IsValidOpportunityId(accountId.Value, 1003, service))
            End Using
        End Sub
    End Class
End Namespace
