' Gives one entry point for licence work: reading licence summaries, editing the installed-product
' list, registering and unregistering, running check-in refreshes, and storing licence XML.
' Summaries and service operations are not bound at construction; every call asks the selector to
' pick one item from the injected summarisers or service managers, so later calls may pick a
' different item. Product-list edits read the stored UserInfo, change its InstalledProducts and
' write the whole object back. Most synchronous members have an Async counterpart that takes the
' same steps in the same order.
Imports Prilelia.Lic.Api.Common
Imports Prilelia.Lic.Api.Common.Service
Imports Prilelia.Lic.Api.Common.Storage
Imports Prilelia.Lic.Api.NonEnterprise.LicType
Imports Prilelia.Lic.Api.NonEnterprise.Summary
Imports Prilelia.Licence.Online.Types

Namespace NonEnterprise.LicenceManager

    Public Class LicenceManager
        Implements ILicenceManager

        ''' <summary>
        ''' Picks one item from _summarisers or _serviceManagers on every call that needs one; the
        ''' result is never cached in a field.
        ''' </summary>
        Private ReadOnly _selector As ILicTypeSelector
        Private ReadOnly _summarisers As ICollection(Of IGetSummary(Of LicenceSummary))
        Private ReadOnly _serviceManagers As ICollection(Of IServiceManager)
        Private ReadOnly _store As ILicManagerStore
        Private ReadOnly _validator As ILicenceValidator

        ''' <summary>
        ''' Invoked after every licence write, in both the synchronous and the asynchronous path.
        ''' </summary>
        Private ReadOnly _companyIdRefresher As ICompanyIdRefresher

        Public Sub New(selector As ILicTypeSelector, summarisers As ICollection(Of IGetSummary(Of LicenceSummary)), serviceManagers As ICollection(Of IServiceManager), store As ILicManagerStore, validator As ILicenceValidator, companyIdRefresher As ICompanyIdRefresher)
            If selector Is Nothing Then
                Throw (New ArgumentNullException(NameOf(selector)))
            End If
            If summarisers Is Nothing Then
                Throw (New ArgumentNullException(NameOf(summarisers)))
            End If
            If serviceManagers Is Nothing Then
                Throw (New ArgumentNullException(NameOf(serviceManagers)))
            End If
            If store Is Nothing Then
                Throw (New ArgumentNullException(NameOf(store)))
            End If
            If validator Is Nothing Then
                Throw (New ArgumentNullException(NameOf(validator)))
            End If
            ' Empty collections are rejected with ArgumentOutOfRangeException, so the selector is
            ' always given at least one candidate to pick from.
            If Not summarisers.Any Then
                Throw (New ArgumentOutOfRangeException(NameOf(summarisers)))
            End If
            If Not serviceManagers.Any Then
                Throw (New ArgumentOutOfRangeException(NameOf(serviceManagers)))
            End If
            _selector = selector
            _summarisers = summarisers
            _serviceManagers = serviceManagers
            _store = store
            _validator = validator
            _companyIdRefresher = companyIdRefresher
        End Sub

        Public ReadOnly Property UserStore As IStore(Of UserInfo) Implements ILicenceManager.UserStore
            Get
                Return _store.UserStore
            End Get
        End Property

        Public ReadOnly Property LogStore As IStore(Of String) Implements ILicenceManager.LogStore
            Get
                Return _store.LogStore
            End Get
        End Property

        ''' <summary>
        ''' Selection runs again on every read, so the task returned is the ExistingTask of
        ''' whichever service manager the selector picks at that moment.
        ''' </summary>
        Public ReadOnly Property RefreshTask As Task Implements ILicenceManager.RefreshTask
            Get
                Return ServiceManager.CheckIn.ExistingTask
            End Get
        End Property

        ''' <summary>
        ''' The summariser is chosen at call time, and the whole summary collection comes from that
        ''' one summariser.
        ''' </summary>
        Public Function GetAllLicences() As ICollection(Of LicenceSummary) Implements ILicenceManager.GetAllLicences
            Return _selector.SelectItem(_summarisers).GetAllSummaries
        End Function

        Public Function GetLicence(productCode As String) As LicenceSummary Implements ILicenceManager.GetLicence
            Return _selector.SelectItem(_summarisers).GetSummary(productCode)
        End Function

        ''' <summary>
        ''' Shared by Refresh, RefreshBackground, Register, Unregister and RefreshTask; it runs the
        ''' selection again each time it is called.
        ''' </summary>
        Private Function ServiceManager() As IServiceManager
            Return _selector.SelectItem(_serviceManagers)
        End Function

        Public Sub Refresh() Implements ILicenceManager.Refresh
            ServiceManager.CheckIn.ExecuteIndependant()
        End Sub

        ''' <summary>
        ''' Passes Nothing as the single argument to ExecuteBackground, unlike Refresh, which calls
        ''' ExecuteIndependant with no arguments.
        ''' </summary>
        Public Sub RefreshBackground() Implements ILicenceManager.RefreshBackground
            ServiceManager.CheckIn.ExecuteBackground(Nothing)
        End Sub

        ''' <summary>
        ''' Read-modify-write of the whole UserInfo. If an entry already has the given ProductCode,
        ''' nothing is added and the store is not written. For example, with "A1" already listed,
        ''' adding "A1" leaves the store untouched, while adding "B2" appends it and saves.
        ''' </summary>
        Public Sub AddProduct(productCode As String, productName As String) Implements ILicenceManager.AddProduct
            Dim userInfo As UserInfo
            userInfo = _store.UserStore.GetItem
            If Not userInfo.InstalledProducts.Any(Function(p) (p.ProductCode = productCode)) Then
                userInfo.InstalledProducts.Add(New InstalledProductDto With {.ProductCode = productCode,
                                               .ProductName = productName})
                _store.UserStore.SetItem(userInfo)
            End If
        End Sub

        ''' <summary>
        ''' Removes every entry with a matching ProductCode, not just the first one. The object is
        ''' saved even when nothing matched.
        ''' </summary>
        Public Sub RemoveProduct(productCode As String) Implements ILicenceManager.RemoveProduct
            Dim userInfo As UserInfo
            userInfo = _store.UserStore.GetItem
            userInfo.InstalledProducts.RemoveAll(Function(p) (p.ProductCode = productCode))
            _store.UserStore.SetItem(userInfo)
        End Sub

        Public Sub Register(token As String, provider As String) Implements ILicenceManager.Register
            ServiceManager.Register.Register(token, provider)
        End Sub

        Public Sub Unregister() Implements ILicenceManager.Unregister
            ServiceManager.Unregister.Unregister()
        End Sub

        Public Function IsLicenceXmlValid(licenceXml As String) As Boolean Implements ILicenceManager.IsLicenceXmlValid
            Return _validator.IsLicenceXmlValid(licenceXml)
        End Function

        ''' <summary>
        ''' The XML is stored first, and the company-id refresh runs only after that write returns.
        ''' If WriteXml throws, the refresh does not run.
        ''' </summary>
        Public Sub WriteLicence(licenceXml As String) Implements ILicenceManager.WriteLicence
            _store.LicenceStore.WriteXml(licenceXml)
            _companyIdRefresher.Refresh()
        End Sub

        Public Function GetRegistrationCode() As String Implements ILicenceManager.GetRegistrationCode
            Return _store.RegCodeStore.GetItem
        End Function

        Public Function LicenceExists() As Boolean Implements ILicenceManager.LicenceExists
            Return _validator.LicenceExists
        End Function

        Public Async Function GetAllLicencesAsync() As Task(Of ICollection(Of LicenceSummary)) Implements ILicenceManager.GetAllLicencesAsync
            ' The outer Await completes the selection, then the inner Await gets the summaries
            ' from the chosen summariser. The same double await pattern is used by the other Async
            ' members that select an item.
            Return Await (Await _selector.SelectItemAsync(_summarisers)).GetAllSummariesAsync
        End Function

        Public Async Function GetLicenceAsync(productCode As String) As Task(Of LicenceSummary) Implements ILicenceManager.GetLicenceAsync
            Return Await (Await _selector.SelectItemAsync(_summarisers)).GetSummaryAsync(productCode)
        End Function

        Private Async Function ServiceManagerAsync() As Task(Of IServiceManager)
            Return Await _selector.SelectItemAsync(_serviceManagers)
        End Function

        Public Async Function RefreshAsync() As Task Implements ILicenceManager.RefreshAsync
            Await (Await ServiceManagerAsync()).CheckIn.ExecuteAsync
        End Function

        ''' <summary>
        ''' Uses the same duplicate check as AddProduct, so SetItemAsync is awaited only when a new
        ''' entry was appended.
        ''' </summary>
        Public Async Function AddProductAsync(productCode As String, productName As String) As Task Implements ILicenceManager.AddProductAsync
            Dim userInfo As UserInfo
            userInfo = Await _store.UserStore.GetItemAsync
            If Not userInfo.InstalledProducts.Any(Function(p) (p.ProductCode = productCode)) Then
                userInfo.InstalledProducts.Add(New InstalledProductDto With {.ProductCode = productCode,
                                               .ProductName = productName})
                Await _store.UserStore.SetItemAsync(userInfo)
            End If
        End Function

        ''' <summary>
        ''' Like RemoveProduct, this removes every match and always saves, even when no entry
        ''' matched.
        ''' </summary>
        Public Async Function RemoveProductAsync(productCode As String) As Task Implements ILicenceManager.RemoveProductAsync
            Dim userInfo As UserInfo
            userInfo = Await _store.UserStore.GetItemAsync
            userInfo.InstalledProducts.RemoveAll(Function(p) (p.ProductCode = productCode))
            Await _store.UserStore.SetItemAsync(userInfo)
        End Function

        Public Async Function RegisterAsync(token As String, provider As String) As Task Implements ILicenceManager.RegisterAsync
            Await (Await ServiceManagerAsync()).Register.RegisterAsync(token, provider)
        End Function

        Public Async Function UnregisterAsync() As Task Implements ILicenceManager.UnregisterAsync
            Await (Await ServiceManagerAsync()).Unregister.UnregisterAsync
        End Function

        ''' <summary>
        ''' Keeps the write-then-refresh order of WriteLicence: RefreshAsync starts only after
        ''' WriteXmlAsync completes, and it is skipped if that write faults.
        ''' </summary>
        Public Async Function WriteLicenceAsync(licenceXml As String) As Task Implements ILicenceManager.WriteLicenceAsync
            Await _store.LicenceStore.WriteXmlAsync(licenceXml)
            Await _companyIdRefresher.RefreshAsync
        End Function

        Public Async Function GetRegistrationCodeAsync() As Task(Of String) Implements ILicenceManager.GetRegistrationCodeAsync
            Return Await _store.RegCodeStore.GetItemAsync
        End Function

    End Class

End Namespace
