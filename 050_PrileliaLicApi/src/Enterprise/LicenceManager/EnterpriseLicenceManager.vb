' Acts as a facade over six injected collaborators: the licence store for reading, writing and
' cache clearing; the service manager's CheckIn, CheckInUserList and Register operations; the
' summariser for per-product and per-user views, user-list checks and messages; the
' registration-code store; the user-list encoder; and the validator. Each member forwards to
' exactly one collaborator, except LicenceExists, which combines the validator with the stored
' licence. The class keeps no state beyond these read-only references, set once in the
' constructor. Sync and Async members come in pairs that reach the same collaborator.
Imports Prilelia.Lic.Api.Common.Storage
Imports Prilelia.Lic.Api.Enterprise.Service
Imports Prilelia.Licence.Online.Types.Enterprise

Namespace Enterprise.LicenceManager
    Public Class EnterpriseLicenceManager
        Implements IEnterpriseLicenceManager

        ReadOnly _licStore As ILicenceStore
        ReadOnly _enterpriseServiceManager As EnterpriseServiceManager
        ReadOnly _summariser As IEnterpriseLicenceSummariser
        ReadOnly _regCodeStore As IGetStore(Of String)
        ReadOnly _userListEncoder As IUserListEncoder
        ReadOnly _validator As IEnterpriseLicenceValidator

        ''' <summary>
        ''' Reads CheckIn's ExistingTask on every access rather than caching it here, so callers
        ''' always see whichever task CheckIn is tracking at that moment.
        ''' </summary>
        ReadOnly Property ExistingRefreshTask As Threading.Tasks.Task Implements IEnterpriseLicenceManager.ExistingRefreshTask
            Get
                Return _enterpriseServiceManager.CheckIn.ExistingTask
            End Get
        End Property

        ''' <summary>
        ''' All six dependencies are stored without checks, so a Nothing argument only surfaces when
        ''' a member that uses it is called.
        ''' </summary>
        Sub New(licStore As ILicenceStore,
                enterpriseServiceManager As EnterpriseServiceManager,
                summariser As IEnterpriseLicenceSummariser,
                regCodeStore As IGetStore(Of String),
                userListEncoder As IUserListEncoder,
                validator As IEnterpriseLicenceValidator)

            _licStore = licStore
            _enterpriseServiceManager = enterpriseServiceManager
            _summariser = summariser
            _regCodeStore = regCodeStore
            _userListEncoder = userListEncoder
            _validator = validator
        End Sub

        ''' <summary>
        ''' Only the store's cache is cleared; the summariser and validator are not touched here.
        ''' </summary>
        Sub ClearCache() Implements IEnterpriseLicenceManager.ClearCache
            _licStore.ClearCache()
        End Sub

        ''' <summary>
        ''' Refresh, RefreshBackground and RefreshAsync all drive the same CheckIn operation and
        ''' differ only in which of its execute methods they call.
        ''' </summary>
        Sub Refresh() Implements IEnterpriseLicenceManager.Refresh
            _enterpriseServiceManager.CheckIn.ExecuteIndependant()
        End Sub

        ''' <summary>
        ''' The handler, Nothing by default, is passed through unchanged, so what happens to
        ''' background errors without one is decided by ExecuteBackground.
        ''' </summary>
        Sub RefreshBackground(Optional errHandler As Action(Of AggregateException) = Nothing) Implements IEnterpriseLicenceManager.RefreshBackground
            _enterpriseServiceManager.CheckIn.ExecuteBackground(errHandler)
        End Sub

        Sub Register(token As String, provider As String) Implements IEnterpriseLicenceManager.Register
            _enterpriseServiceManager.Register.Register(token, provider)
        End Sub

        ''' <summary>
        ''' Uses the CheckInUserList operation rather than CheckIn, with the same execute style as
        ''' Refresh.
        ''' </summary>
        Sub SubmitUserList(userList As List(Of EnterpriseProductDto)) Implements IEnterpriseLicenceManager.SubmitUserList
            _enterpriseServiceManager.CheckInUserList.ExecuteIndependant(userList)
        End Sub

        ''' <summary>
        ''' The XML is written without checking it first; callers wanting a check should call
        ''' IsLicenceXmlValid before this.
        ''' </summary>
        Sub WriteLicence(licenceXml As String) Implements IEnterpriseLicenceManager.WriteLicence
            _licStore.WriteXml(licenceXml)
        End Sub

        Function GetAssignedModules(userIdentifier As String) As List(Of String) Implements IEnterpriseLicenceManager.GetAssignedModules
            Return _summariser.GetAssignedModules(userIdentifier)
        End Function

        ''' <summary>
        ''' Reads EnterpriseActivation straight off the store's item, so that item must not be
        ''' Nothing, while a Nothing activation is passed back to the caller as is.
        ''' </summary>
        Function GetLicence() As EnterpriseActivationDto Implements IEnterpriseLicenceManager.GetLicence
            Return _licStore.GetItem.EnterpriseActivation
        End Function

        ''' <summary>
        ''' Product-wide summary; the overload below narrows the same summary to one user.
        ''' </summary>
        Function GetLicence(productCode As String) As EnterpriseLicenceSummary Implements IEnterpriseLicenceManager.GetLicence
            Return _summariser.GetSummary(productCode)
        End Function

        Function GetLicence(productCode As String, userIdentifier As String) As EnterpriseLicenceSummary Implements IEnterpriseLicenceManager.GetLicence
            Return _summariser.GetSummary(productCode, userIdentifier)
        End Function

        Function GetRegistrationCode() As String Implements IEnterpriseLicenceManager.GetRegistrationCode
            Return _regCodeStore.GetItem
        End Function

        Function GetUserListCode(userList As List(Of EnterpriseProductDto)) As String Implements IEnterpriseLicenceManager.GetUserListCode
            Return _userListEncoder.Encode(userList)
        End Function

        ''' <summary>
        ''' The validator's method is used as named there; its result is returned unchanged.
        ''' </summary>
        Function IsLicenceXmlValid(licenceXml As String) As Boolean Implements IEnterpriseLicenceManager.IsLicenceXmlValid
            Return _validator.IsEnterpiseLicenceXmlValid(licenceXml)
        End Function

        ''' <summary>
        ''' Both tests must pass: the inner validator must report a licence and the stored
        ''' activation must be non-Nothing. AndAlso short-circuits, so the store is only read when
        ''' the first test is true; for example, a validator result of True with a Nothing
        ''' activation gives False.
        ''' </summary>
        Function LicenceExists() As Boolean Implements IEnterpriseLicenceManager.LicenceExists
            Return _validator.InnerValidator.LicenceExists AndAlso GetLicence() IsNot Nothing
        End Function

        Function ValidateUserList(userList As List(Of EnterpriseProductDto)) As List(Of String) Implements IEnterpriseLicenceManager.ValidateUserList
            Return _summariser.ValidateUserList(userList)
        End Function

        ''' <summary>
        ''' Returns the summariser's licence messages, so what counts as an error is set there.
        ''' </summary>
        Function GetLicenceErrors() As List(Of String) Implements IEnterpriseLicenceManager.GetLicenceErrors
            Return _summariser.GetLicenceMessages
        End Function


        ''' <summary>
        ''' Each Async member awaits its collaborator's task, so exceptions from that collaborator
        ''' surface when the caller awaits the returned task.
        ''' </summary>
        Async Function RefreshAsync() As Threading.Tasks.Task Implements IEnterpriseLicenceManager.RefreshAsync
            Await _enterpriseServiceManager.CheckIn.ExecuteAsync
        End Function

        Async Function GetAssignedModulesAsync(userIdentifier As String) As Threading.Tasks.Task(Of List(Of String)) Implements IEnterpriseLicenceManager.GetAssignedModulesAsync
            Return Await _summariser.GetAssignedModulesAsync(userIdentifier)
        End Function

        Async Function GetLicenceAsync() As Threading.Tasks.Task(Of EnterpriseActivationDto) Implements IEnterpriseLicenceManager.GetLicenceAsync
            ' The parentheses make the await finish before EnterpriseActivation is read, with the
            ' same non-Nothing requirement on the item as GetLicence.
            Return (Await _licStore.GetItemAsync).EnterpriseActivation
        End Function

        Async Function GetLicenceAsync(productCode As String) As Threading.Tasks.Task(Of EnterpriseLicenceSummary) Implements IEnterpriseLicenceManager.GetLicenceAsync
            Return Await _summariser.GetSummaryAsync(productCode)
        End Function

        Async Function GetLicenceAsync(productCode As String, userIdentifier As String) As Threading.Tasks.Task(Of EnterpriseLicenceSummary) Implements IEnterpriseLicenceManager.GetLicenceAsync
            Return Await _summariser.GetSummaryAsync(productCode, userIdentifier)
        End Function

        Async Function GetRegistrationCodeAsync() As Threading.Tasks.Task(Of String) Implements IEnterpriseLicenceManager.GetRegistrationCodeAsync
            Return Await _regCodeStore.GetItemAsync
        End Function

        Async Function RegisterAsync(token As String, provider As String) As Threading.Tasks.Task Implements IEnterpriseLicenceManager.RegisterAsync
            Await _enterpriseServiceManager.Register.RegisterAsync(token, provider)
        End Function

        Async Function SubmitUserListAsync(userList As List(Of EnterpriseProductDto)) As Threading.Tasks.Task Implements IEnterpriseLicenceManager.SubmitUserListAsync
            Await _enterpriseServiceManager.CheckInUserList.ExecuteAsync(userList)
        End Function

        Async Function ValidateUserListAsync(userList As List(Of EnterpriseProductDto)) As Threading.Tasks.Task(Of List(Of String)) Implements IEnterpriseLicenceManager.ValidateUserListAsync
            Return Await _summariser.ValidateUserListAsync(userList)
        End Function

        Async Function GetLicenceErrorsAsync() As Threading.Tasks.Task(Of List(Of String)) Implements IEnterpriseLicenceManager.GetLicenceErrorsAsync
            Return Await _summariser.GetLicenceMessagesAsync
        End Function

    End Class
End Namespace
