Imports System.IO
Imports Prilelia.Lic.Api
Imports Prilelia.Lic.Api.Common
Imports Prilelia.Lic.Api.Common.ComputerIds
Imports Prilelia.Lic.Api.Common.Storage
Imports Prilelia.Lic.Api.NonEnterprise
Imports Prilelia.Lic.Api.NonEnterprise.LicenceManager
Imports Prilelia.Lic.Api.NonEnterprise.Standard
Imports Prilelia.Lic.Api.NonEnterprise.Standard.Storage
Imports Prilelia.Lic.Api.NonEnterprise.Summary
Imports Prilelia.Lic.Api.NonEnterprise.TerminalCitrix
Imports Prilelia.Licence.Online.Types
Imports Prilelia.Licence.Online.Types.Standard
Imports Prilelia.Licence.Online.Types.TerminalCitrix
Imports Xunit

Namespace LicApi

    ''' <summary>
    ''' The licence status rules, through the licence manager as its builder joins it. The tests
    ''' start behind the signature check: what the builder hands the summarisers (the licence
    ''' store, the signature validator, the machine's ids) is given here.
    ''' </summary>
    Public Class LicenceStatusRulesTests

        ''' <summary>
        ''' Replaces the licence store. It returns whatever Activation the test last set, so
        ''' changing fields of _store.Activation changes what the next summary sees.
        ''' </summary>
        Private Class StoredActivation
            Implements IGetStore(Of ActivationDto)
            Public Property Activation As ActivationDto
            Public Function GetItem() As ActivationDto Implements IGetStore(Of ActivationDto).GetItem
                Return Activation
            End Function
            Public Function GetItemAsync() As Task(Of ActivationDto) Implements IGetStore(Of ActivationDto).GetItemAsync
                Return Task.FromResult(Activation)
            End Function
        End Class

        ''' <summary>
        ''' Replaces the signature check. Every validity question returns Valid and LicenceExists
        ''' always returns True, so the tests reach the status rules and can fail the signature by
        ''' setting Valid to False.
        ''' </summary>
        Private Class SignatureCheck
            Implements ILicenceValidator
            Public Property Valid As Boolean = True
            Public Function IsLicenceXmlValid(licenceXml As String) As Boolean Implements ILicenceValidator.IsLicenceXmlValid
                Return Valid
            End Function
            Public Function LicenceExists() As Boolean Implements ILicenceValidator.LicenceExists
                Return True
            End Function
            Public Function IsExistingLicenceValid() As Boolean Implements ILicenceValidator.IsExistingLicenceValid
                Return Valid
            End Function
            Public Function IsExistingLicenceValidAsync() As Task(Of Boolean) Implements ILicenceValidator.IsExistingLicenceValidAsync
                Return Task.FromResult(Valid)
            End Function
        End Class

        ''' <summary>
        ''' Gives fixed identities: "PC-1" is the computer id that activations are matched to, and
        ''' "client-7" is the client name used for Terminal/Citrix users.
        ''' </summary>
        Private Class ThisComputer
            Implements IComputerIdManager
            Public Function GetComputerId() As String Implements IComputerIdManager.GetComputerId
                Return "PC-1"
            End Function
            Public Function GetComputerName() As String Implements IComputerIdManager.GetComputerName
                Return "SERVER"
            End Function
            Public Function GetClientComputerName() As String Implements IComputerIdManager.GetClientComputerName
                Return "client-7"
            End Function
        End Class

        ''' <summary>
        ''' Always reports a local session on a physical machine.
        ''' </summary>
        Private Class LocalSession
            Implements IRdpValidator
            Public Function IsRemoteDesktop() As Boolean Implements IRdpValidator.IsRemoteDesktop
                Return False
            End Function
            Public Function IsVirtualMachine() As Boolean Implements IRdpValidator.IsVirtualMachine
                Return False
            End Function
        End Class

        Private ReadOnly _store As New StoredActivation
        Private ReadOnly _signature As New SignatureCheck
        Private ReadOnly _manager As ILicenceManager

        Public Sub New()
            Dim computer As New ThisComputer
            ' A fresh folder per test instance keeps each test's user store apart.
            Dim folder = Path.Combine(Path.GetTempPath(), "lic-" & Guid.NewGuid().ToString("N"))
            Dim builder As New LicenceManagerBuilder(Function(c)
                                                         c.StorageFolder = folder
                                                         c.ComputerIdManager = computer
                                                         Return c
                                                     End Function)
            ' Replacing LicenceSummarisers feeds the test's store, signature check and computer to
            ' both summarisers. GetSummaryCast wraps the standard one so its
            ' StandardLicenceSummary results fit a list of LicenceSummary. The Terminal/Citrix
            ' test sets IsTerminalCitrix in the user store before it expects the second
            ' summariser's rules.
            builder.LicenceSummarisers = New List(Of IGetSummary(Of LicenceSummary)) From {
                New GetSummaryCast(New GetSummaryWithOutRefresh(Of StandardLicenceSummary)(New StandardGeneralSummariser(_store, _signature, computer),
                                                                                         New StandardLicenceSummariser(7, builder.UserStore, _store, New LocalSession),
                                                                                         builder.UserStore, NonEnterprise.LicType.LicenceType.Standard)),
                New GetSummaryWithOutRefresh(Of LicenceSummary)(New TcGeneralSummariser(_store, _signature, computer),
                                                                New TcLicenceSummariser(7, builder.UserStore, _store, computer),
                                                                builder.UserStore, NonEnterprise.LicType.LicenceType.TerminalCitrix)}
            ' Build comes after the summarisers are set, so the manager is made with these ones.
            _manager = builder.Build()
            ' Registering ES200NLJ gives the product name "NL Journals" that the status messages
            ' quote.
            _manager.AddProduct("ES200NLJ", "NL Journals")
        End Sub

        Private Sub LicenceStandard(ParamArray products As StandardProductDto())
            ' Replaces the whole activation with a standard one for "PC-1", the id ThisComputer
            ' returns, so the machine check passes.
            _store.Activation = New ActivationDto With {
                .StandardActivation = New StandardActivationDto With {.MachineId = "PC-1", .Products = products.ToList()}}
        End Sub

        Private Shared Function Product(expiry As Date, Optional demo As Boolean = False) As StandardProductDto
            ' Every product uses the code the constructor registered; only its expiry and demo
            ' flag vary.
            Return New StandardProductDto With {.ProductCode = "ES200NLJ", .ExpiryDate = expiry, .IsDemo = demo}
        End Function

        <Fact>
        Public Sub StandardLicenceIsLicensedWarnedExpiredOrDemoByItsExpiryDate()
            ' An expiry 30 days out is Ok, 3 days out gives a Warning, and yesterday gives an
            ' expired LicenceError.
            LicenceStandard(Product(Today.AddDays(30)))
            Dim summary = CType(_manager.GetLicence("ES200NLJ"), StandardLicenceSummary)
            Assert.Equal(LicenceStatus.Ok, summary.Status)
            Assert.Equal("Licensed", summary.Message)
            Assert.Equal("NL Journals", summary.ProductName)

            LicenceStandard(Product(Today.AddDays(3)))
            summary = _manager.GetLicence("ES200NLJ")
            Assert.Equal(LicenceStatus.Warning, summary.Status)
            Assert.StartsWith("Your NL Journals licence will expire in", summary.Message)

            LicenceStandard(Product(Today.AddDays(-1)))
            summary = _manager.GetLicence("ES200NLJ")
            Assert.Equal(LicenceStatus.LicenceError, summary.Status)
            Assert.Equal("Your NL Journals licence has expired. Contact your IT administrator.", summary.Message)

            ' A demo is never warned of its end.
            LicenceStandard(Product(Today.AddDays(3), demo:=True))
            summary = _manager.GetLicence("ES200NLJ")
            Assert.Equal(LicenceStatus.Ok, summary.Status)
            Assert.True(summary.IsDemo)
            Assert.Equal("Demo Licence", summary.Message)
        End Sub

        <Fact>
        Public Sub AProductTheLicenceDoesNotHoldIsUnlicensedUnderItsOwnCode()
            ' The licence holds only ES200NLJ. Asking for ES200SLI returns an error summary that
            ' keeps the requested code, with "Product not installed" as the name.
            LicenceStandard(Product(Today.AddDays(30)))

            Dim summary = _manager.GetLicence("ES200SLI")

            Assert.Equal(LicenceStatus.LicenceError, summary.Status)
            Assert.Equal("ES200SLI", summary.ProductCode)
            Assert.Equal("Product not installed", summary.ProductName)
        End Sub

        <Fact>
        Public Sub ALicenceFailingTheGeneralChecksLicensesNoProduct()
            LicenceStandard(Product(Today.AddDays(30)))
            ' A machine id other than ThisComputer's "PC-1" fails the general checks, although the
            ' product still has 30 days left.
            _store.Activation.StandardActivation.MachineId = "PC-2"
            Dim summary = _manager.GetLicence("ES200NLJ")
            Assert.Equal(LicenceStatus.LicenceError, summary.Status)
            Assert.Equal("This licence was meant for another computer. Contact your IT administrator.", summary.Message)

            _store.Activation.StandardActivation.MachineId = "PC-1"
            ' Restoring the machine id leaves the past activation expiry as the only failure, and
            ' that failure asks for an online refresh.
            _store.Activation.StandardActivation.ActivationExpiryDate = Now.AddDays(-1)
            summary = _manager.GetLicence("ES200NLJ")
            Assert.Equal(LicenceStatus.LicenceError, summary.Status)
            Assert.Equal("Please connect to the internet to refresh your licence.", summary.Message)

            ' Clearing the activation expiry leaves the failing signature as the only check that
            ' fails.
            _store.Activation.StandardActivation.ActivationExpiryDate = Nothing
            _signature.Valid = False
            summary = _manager.GetLicence("ES200NLJ")
            Assert.Equal(LicenceStatus.LicenceError, summary.Status)
            Assert.Equal("No valid licence was found. Have you registered your computer?", summary.Message)
            ' GetAllLicences holds one summary, for the single product added in the constructor,
            ' and it carries the same error.
            Assert.Equal(LicenceStatus.LicenceError, _manager.GetAllLicences().Single().Status)
        End Sub

        <Fact>
        Public Sub TerminalCitrixUsersAreLicensedByTheirClientNameOnTheLicensedServer()
            ' Reading the user info, setting the flag and writing it back switches the manager to
            ' the Terminal/Citrix rules.
            Dim info = _manager.UserStore.GetItem()
            info.IsTerminalCitrix = True
            _manager.UserStore.SetItem(info)
            ' ServerIds must contain the server's id "PC-1", and each product lists the client
            ' names it allows. The client "client-7" matches "CLIENT-7", so the match ignores
            ' case.
            _store.Activation = New ActivationDto With {
                .TerminalCitrixActivation = New TCActivationDto With {
                    .ServerIds = New HashSet(Of String) From {"PC-1"},
                    .Products = New List(Of TCProductDto) From {
                        New TCProductDto With {.ProductCode = "ES200NLJ", .ClientNames = New List(Of String) From {"CLIENT-7"}, .ExpiryDate = Today.AddDays(30)},
                        New TCProductDto With {.ProductCode = "ES200SLI", .ClientNames = New List(Of String) From {"client-8"}, .ExpiryDate = Today.AddDays(30)}}}}

            Dim summary = _manager.GetLicence("ES200NLJ")
            Assert.Equal(LicenceStatus.Ok, summary.Status)
            Assert.Equal("Licensed", summary.Message)

            ' ES200SLI allows only "client-8", so this client is refused even though the server
            ' matches.
            summary = _manager.GetLicence("ES200SLI")
            Assert.Equal(LicenceStatus.LicenceError, summary.Status)
            Assert.StartsWith("You are not licensed to use", summary.Message)

            ' Once the server id no longer matches, even a listed client is refused, with the
            ' server message.
            _store.Activation.TerminalCitrixActivation.ServerIds = New HashSet(Of String) From {"PC-2"}
            summary = _manager.GetLicence("ES200NLJ")
            Assert.Equal(LicenceStatus.LicenceError, summary.Status)
            Assert.Equal("This licence was meant for another server. Contact your IT administrator.", summary.Message)
        End Sub

    End Class

End Namespace
