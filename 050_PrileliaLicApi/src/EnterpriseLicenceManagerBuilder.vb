' Builds the object graph for an enterprise licence manager from one configuration object. The
' constructor starts from defaults, lets the caller adjust them, and rejects the config if any
' public property is still Nothing. It then creates shared pieces: a string store, an encryptor, a
' deserialiser, one service client and one singleton task container. These feed the licence store,
' the validators, the registration code store and the service manager. Build packages whatever the
' public properties hold at that moment into an EnterpriseLicenceManager.
Imports System.Reflection
Imports System.ServiceModel
Imports Prilelia.Lic.Api.PrileliaLicenceService
Imports Prilelia.Lic.Api.Common
Imports Prilelia.Lic.Api.Common.ComputerIds
Imports Prilelia.Lic.Api.Common.Encryption
Imports Prilelia.Lic.Api.Common.Serialisation
Imports Prilelia.Lic.Api.Common.Service
Imports Prilelia.Lic.Api.Common.Storage
Imports Prilelia.Lic.Api.Common.TaskManagement
Imports Prilelia.Lic.Api.Enterprise
Imports Prilelia.Lic.Api.Enterprise.LicenceManager
Imports Prilelia.Lic.Api.Enterprise.Service
Imports Prilelia.Lic.Api.Enterprise.Storage
Imports Prilelia.Licence.Online.Types.Enterprise

Public Class EnterpriseLicenceManagerBuilder
    Public Property LicenceStore As ILicenceStore
    Public Property Validator As IEnterpriseLicenceValidator
    Public Property Summariser As IEnterpriseLicenceSummariser
    Public Property RegCodeStore As IGetStore(Of String)
    Public Property UserListEncoder As IUserListEncoder
    Public Property EnterpriseServiceManager As EnterpriseServiceManager

    ''' <summary>
    ''' changeConfig gets the already-defaulted config and may change and return it, or return
    ''' another LicenceConfig; returning Nothing raises ArgumentException.
    ''' </summary>
    Public Sub New(Optional changeConfig As Func(Of LicenceConfig, LicenceConfig) = Nothing)
        Dim config As EnterpriseLicenceManagerConfig = GetDefaultConfig()
        If changeConfig IsNot Nothing Then
            Dim newConfig As LicenceConfig = changeConfig.Invoke(config)
            If newConfig Is Nothing Then Throw New ArgumentException("The config provided cannot be null", NameOf(changeConfig))
            config = newConfig
        End If
        ' Reads every public instance property of the config's runtime type, including derived
        ' ones, and throws ArgumentNullException naming the first one found that is Nothing, so no
        ' setting may be left unset.
        Dim noValue = config.GetType().GetProperties(BindingFlags.Instance Or BindingFlags.Public).FirstOrDefault(Function(p) p.GetValue(config) Is Nothing)
        If noValue IsNot Nothing Then Throw New ArgumentNullException(noValue.Name)

        '-- Common --
        Dim miscStringStore = New StringStore(config.StorageFolder)
        ' The same encryptor instance goes to both the licence deserialiser and the registration
        ' serialiser, so both use one key.
        Dim encryptor = New Encryptor(config.EncryptionKey)
        Dim deserialiser = New LicenceDeserialiser(config.ActivationDisplayTag, config.EncryptedDisplayTag, New XmlSerialiser(Of Licence.Online.Types.ActivationDto), encryptor)
        ' The licence store and its reader share the string store and LicenceFileName, so they
        ' address the same stored licence.
        LicenceStore = New LicenceStore(config.LicenceFileName, miscStringStore, New GetStore(Of Licence.Online.Types.ActivationDto)(deserialiser, miscStringStore, config.LicenceFileName))
        Dim outerValidator = New LicenceValidator(config.LicenceFileName, deserialiser, New LicenceSignatureChecker(config.ActivationDisplayTag, config.EncryptedDisplayTag, config.SignatureKey), miscStringStore)
        Validator = New EnterpriseLicenceValidator(outerValidator, deserialiser)
        Dim licenceService As New PrileliaLicenceServiceClient(New BasicHttpBinding(BasicHttpSecurityMode.Transport), New EndpointAddress(config.LicenceServiceUrl))
        ' The summariser receives the inner validator exposed by the enterprise validator, not the
        ' enterprise validator itself.
        Summariser = New EnterpriseLicenceSummariser(config.WarningDays, LicenceStore, Validator.InnerValidator, config.ComputerIdManager)

        Dim oldComputerIdManager = New OldComputerIdManager(config.OldComputerIdConfig, miscStringStore, New XmlSerialiser(Of List(Of Integer)))
        Dim regStore = New EnterpriseRegDtoStore(config.ComputerIdManager, oldComputerIdManager)
        RegCodeStore = New EnterpriseRegCodeStore(New RegistrationSerialiser(config.RegistrationDisplayTag, config.EncryptedDisplayTag, New XmlSerialiser(Of Licence.Online.Types.RegistrationDto), encryptor), regStore)
        UserListEncoder = New UserListEncoder(New UserListEncoderParams(config.UserIdColumnName, config.ColumnSeparator, config.RowSeparator, config.InUseSymbol, config.NotInUseSymbol))

        '-- CheckInservices --
        Dim singletons As New SingletonTaskContainer
        Dim checkInStore = New EnterpriseCheckInStore(LicenceStore, config.ComputerIdManager)
        ' Both check-in tasks are registered in the same singleton container; the registration
        ' executor is not wrapped in a SingletonTask.
        EnterpriseServiceManager = New EnterpriseServiceManager(
            New SingletonTask(New CheckInExecutor(Of EnterpriseCheckInDto)(checkInStore, LicenceStore, New EnterpriseCheckIn(licenceService)), singletons),
            New SingletonTask(Of List(Of EnterpriseProductDto))(New CheckInExecutor(Of EnterpriseCheckInDto, List(Of EnterpriseProductDto))(checkInStore, LicenceStore, New EnterpriseUserListCheckIn(licenceService)), singletons),
            New RegistrationExecutor(Of EnterpriseRegistrationDto)(licenceService, LicenceStore, New IdentityCompanyIdRefresher, New EnterpriseRegisterExtractor(regStore)))

        '-- Set certificate acceptance --
        CertificateBypass.Initialise(config)
    End Sub

    ''' <summary>
    ''' Fills the base defaults through LicenceManagerBuilder, then sets the user-list format. A
    ''' supplied startConfig is changed in place and returned, so these five values overwrite
    ''' whatever it held.
    ''' </summary>
    Public Shared Function GetDefaultConfig(Optional startConfig As EnterpriseLicenceManagerConfig = Nothing) As EnterpriseLicenceManagerConfig
        Dim config As EnterpriseLicenceManagerConfig = If(startConfig, New EnterpriseLicenceManagerConfig)
        LicenceManagerBuilder.GetDefaultConfig(config)
        config.UserIdColumnName = "User ID"
        config.ColumnSeparator = ","
        config.RowSeparator = Environment.NewLine
        config.InUseSymbol = "YES"
        config.NotInUseSymbol = "NO"
        Return config
    End Function

    ''' <summary>
    ''' Creates a new manager on each call from the current property values. Reassigning a property
    ''' before calling Build swaps that component, and managers built from one builder share its
    ''' components.
    ''' </summary>
    Public Function Build() As IEnterpriseLicenceManager
        Return New EnterpriseLicenceManager(LicenceStore, EnterpriseServiceManager, Summariser, RegCodeStore, UserListEncoder, Validator)
    End Function
End Class
