Imports System.IO
Imports System.ServiceModel
Imports Prilelia.Lic.Api
Imports Prilelia.Lic.Api.NonEnterprise.LicenceManager
Imports Prilelia.LicenceService.StandIn
Imports Prilelia.Licence.Online.Types
Imports Xunit

Namespace LicApi

    ''' <summary>
    ''' The licence manager against the licence service, which the stand-in plays on this
    ''' machine and which refuses everything; the caller's config names its address.
    ''' </summary>
    Public Class LicenceManagerServiceTests

        ''' <summary>
        ''' A new folder name for each test-class instance, and xUnit makes one instance per test.
        ''' Each test's manager therefore starts with its own empty storage.
        ''' </summary>
        Private ReadOnly _folder As String = Path.Combine(Path.GetTempPath(), "lic-" & Guid.NewGuid().ToString("N")) & Path.DirectorySeparatorChar

        Private Function NewManager() As ILicenceManager
            Dim service = LicenceServiceStandIn.ForThisProcess()
            Return New LicenceManagerBuilder(Function(c)
                                                 c.StorageFolder = _folder
                                                 c.LicenceServiceUrl = service.ServiceUrl
                                                 Return c
                                             End Function).Build()
        End Function

        <Fact>
        Public Sub RegisteringOnlineIsRefusedAndWritesNoLicence()
            Dim manager = NewManager()

            ' Assert.Throws(Of Exception) passes only for the exact type Exception, so the manager
            ' has to surface the refusal as a plain Exception.
            Dim refused = Assert.Throws(Of Exception)(Sub() manager.Register("made-up-code", "google"))

            Assert.Equal("Error registering: The licence service refused RegisterStandard: no licence is issued to this computer.", refused.Message)
            Assert.False(manager.LicenceExists())

            ' A Terminal Services/Citrix server registers through its own operation.
            Dim info = manager.UserStore.GetItem()
            ' Saving IsTerminalCitrix into the user store switches Register to the Terminal
            ' Services operation named in the second refusal.
            info.IsTerminalCitrix = True
            manager.UserStore.SetItem(info)
            refused = Assert.Throws(Of Exception)(Sub() manager.Register("made-up-code", "google"))
            Assert.Contains("refused RegisterTCServerNew", refused.Message)
            Assert.False(manager.LicenceExists())
        End Sub

        <Fact>
        Public Sub CheckInAndUnregisterAreRefusedAndLeaveTheUserAsItWas()
            Dim manager = NewManager()
            ' Adding a product gives the user store one installed product to check once the
            ' refused calls are done.
            manager.AddProduct("ES200NLJ", "NL Journals")

            Dim refused = Assert.Throws(Of Exception)(Sub() manager.Refresh())
            Assert.Equal("Error refreshing licence: The licence service refused CheckInStandard: no licence is issued to this computer.", refused.Message)

            ' Unlike Refresh, Unregister lets the service's FaultException through unwrapped, and
            ' Assert.Throws needs that exact type.
            Dim fault = Assert.Throws(Of FaultException)(Sub() manager.Unregister())
            Assert.Contains("refused UnregisterStandard", fault.Message)

            Assert.False(manager.LicenceExists())
            Dim info = manager.UserStore.GetItem()
            ' CompanyId still 0 and the one installed product unchanged show the refused calls
            ' left the user store as it was.
            Assert.Equal(0, info.CompanyId)
            Assert.Equal("ES200NLJ", info.InstalledProducts.Single().ProductCode)
        End Sub

        <Fact>
        Public Sub AMadeUpActivationCodeIsRefusedOffline()
            Dim manager = NewManager()
            Dim madeUp = "<Prilelia_Activation_2014>made up</Prilelia_Activation_2014>"

            ' The made-up XML fails validation and writing it throws, so GetLicence still finds no
            ' licence.
            Assert.False(manager.IsLicenceXmlValid(madeUp))
            Assert.ThrowsAny(Of Exception)(Sub() manager.WriteLicence(madeUp))

            Dim summary = manager.GetLicence("ES200NLJ")
            Assert.Equal(LicenceStatus.LicenceError, summary.Status)
            Assert.Equal("No valid licence was found. Have you registered your computer?", summary.Message)
        End Sub

    End Class

End Namespace
