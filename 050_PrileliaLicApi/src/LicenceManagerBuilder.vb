' Assembles the licence manager's object graph from a LicenceConfig: defaults first, then an
' optional caller transform, then overrides from app settings, then a check that no public
' property is null. From that final config it builds the shared file stores, the encryption and
' signature pieces, one service manager per licence type for check-in, registration and
' unregistering, and one summariser per type. These are exposed as settable properties. Build
' wires their current values into a LicenceManager, so any property replaced between construction
' and Build is what the manager receives.
Imports Prilelia.Lic.Api.Common.Service
Imports Prilelia.Lic.Api.Common.Serialisation
Imports Prilelia.Lic.Api.Common.Encryption
Imports Prilelia.Lic.Api.Common.Storage
Imports Prilelia.Lic.Api.Common.TaskManagement
Imports Prilelia.Lic.Api.Common
Imports Prilelia.Lic.Api.Common.ComputerIds
Imports Prilelia.Lic.Api.NonEnterprise
Imports Prilelia.Lic.Api.NonEnterprise.LicenceManager
Imports Prilelia.Lic.Api.NonEnterprise.Standard
Imports Prilelia.Lic.Api.NonEnterprise.Standard.Service
Imports Prilelia.Lic.Api.NonEnterprise.TerminalCitrix
Imports Prilelia.Lic.Api.NonEnterprise.TerminalCitrix.Service
Imports Prilelia.Lic.Api.NonEnterprise.LicType
Imports Prilelia.Licence.Online.Types
Imports System.ServiceModel
Imports System.Reflection
Imports Prilelia.Licence.Online.Types.Standard
Imports Prilelia.Licence.Online.Types.TerminalCitrix
Imports Prilelia.Lic.Api.Common.Storage.NonGeneric
Imports Prilelia.Lic.Api.NonEnterprise.Summary
Imports Prilelia.Lic.Api.NonEnterprise.Standard.Storage
Imports Prilelia.Lic.Api.NonEnterprise.TerminalCitrix.Storage
Imports System.Configuration


Public Class LicenceManagerBuilder
    ''' <summary>
    ''' Creates a new licence manager builder
    ''' </summary>
    ''' <param name="changeConfig">Optional method to change the default config</param>
    Public Sub New(Optional changeConfig As Func(Of LicenceConfig, LicenceConfig) = Nothing)
        Dim Config As LicenceConfig = GetDefaultConfig()

        ' changeConfig receives the default config and must return the config to use; it may
        ' change and return the same instance or build a new one.
        If changeConfig IsNot Nothing Then
            'This technique to pass in a ref pram via a lambda is a bit strange, but seems to work
            Dim tempConfig As LicenceConfig = changeConfig.Invoke(Config)

            If tempConfig Is Nothing Then
                Throw New ArgumentException("The config provided cannot be null", NameOf(changeConfig))
            End If

            Config = tempConfig
        End If

        ' Runs after changeConfig, so a non-blank app setting for any of these four names wins
        ' over both the defaults and the caller's lambda.
        SetFromAppSettings(Config, New String() {NameOf(Config.LicenceServiceUrl),
                                                 NameOf(Config.IgnoreSslErrors),
                                                 NameOf(Config.EncryptionKey),
                                                 NameOf(Config.SignatureKey)})

        ' Every public instance property must be non-null, and value-type ones can never fail
        ' here. The first null found is reported by name: a lambda returning a config with
        ' LicenceServiceUrl = Nothing throws ArgumentNullException("LicenceServiceUrl").
        Dim nullProp As PropertyInfo = Config.GetType().GetProperties(BindingFlags.Instance Or BindingFlags.Public).FirstOrDefault(Function(p) p.GetValue(Config) Is Nothing)
        If nullProp IsNot Nothing Then Throw New ArgumentNullException(nullProp.Name)

        'generic storage
        Dim rawStore As New StringStore(Config.StorageFolder)
        ' User info and log share one StringStore rooted at StorageFolder with the licence file,
        ' kept apart only by file name; each has its own serialiser and a factory for a fresh
        ' item.
        UserStore = New Store(Of UserInfo)(New XmlSerialiser(Of UserInfo), rawStore, Config.UserInfoFileName, Function() New UserInfo)
        LogStore = New Store(Of String)(New IdentitySerialiser, rawStore, Config.LogFileName, Function() "")

        Dim encr As New Encryptor(Config.EncryptionKey)
        ' One Encryptor serves licence reading here and registration code serialising below, and
        ' licDeserialiser is reused by the validator, so the store and the validator read the
        ' licence file the same way.
        Dim licDeserialiser As New LicenceDeserialiser(Config.ActivationDisplayTag, Config.EncryptedDisplayTag, New XmlSerialiser(Of ActivationDto), encr)
        ' LicenceStore is later handed to each CompanyIdRefresher as its licence source.
        LicenceStore = New LicenceStore(Config.LicenceFileName, rawStore, New GetStore(Of ActivationDto)(licDeserialiser, rawStore, Config.LicenceFileName))

        'Select the lic type
        LicenceTypeSelector = New LicTypeSelector(New LicTypeDeterminant(UserStore))

        'Validator
        Validator = New LicenceValidator(Config.LicenceFileName, licDeserialiser, New LicenceSignatureChecker(Config.ActivationDisplayTag, Config.EncryptedDisplayTag, Config.SignatureKey), rawStore)

        'Service managers
        ServiceManagers = New List(Of IServiceManager)

        ' One client using HTTPS transport security is shared by both licence types for check-in
        ' and registration.
        Dim licenceServiceClient As New PrileliaLicenceService.PrileliaLicenceServiceClient(New BasicHttpBinding(BasicHttpSecurityMode.Transport), New EndpointAddress(Config.LicenceServiceUrl))
        Dim oldComputerIdManager As New OldComputerIdManager(Config.OldComputerIdConfig, rawStore, New XmlSerialiser(Of List(Of Integer)))

        'Standard
        Dim stdCheckInTask As New SingletonTask(New CheckInExecutor(Of StandardCheckInDto)(New StandardCheckInStore(UserStore, Config.ComputerIdManager), LicenceStore, New StandardCheckInExtractor(licenceServiceClient)), New SingletonTaskContainer)
        ' The Standard and Terminal/Citrix managers differ in their DTO stores and unregister
        ' step: only the Standard unregister gets the service client and user store, while
        ' Terminal/Citrix uses IdentityUnregister, and its registration DTO store gets no
        ' UserStore.
        ServiceManagers.Add( New ServiceManager(stdCheckInTask,
                                               New RegistrationExecutor(Of StandardRegistrationDto)(licenceServiceClient, LicenceStore, New CompanyIdRefresher(Validator, LicenceStore, UserStore), New StandardRegisterExtractor(New StandardRegDtoStore(UserStore, Config.ComputerIdManager, oldComputerIdManager))),
                                               New StandardUnregister(licenceServiceClient, Config.ComputerIdManager, UserStore),
                                               LicenceType.Standard))

        'Term Cit
        Dim tCitCheckInTask As New SingletonTask(New CheckInExecutor(Of TCCheckInDto)(New TcCheckInStore(UserStore, Config.ComputerIdManager), LicenceStore, New TcCheckInExtractor(licenceServiceClient)), New SingletonTaskContainer)
        ServiceManagers.Add(New ServiceManager(tCitCheckInTask,
                                               New RegistrationExecutor(Of TCRegistrationDto)(licenceServiceClient, LicenceStore, New CompanyIdRefresher(Validator, LicenceStore, UserStore), New TcRegisterExtractor(New TcRegDtoStore(Config.ComputerIdManager, oldComputerIdManager))),
                                               New IdentityUnregister,
                                               LicenceType.TerminalCitrix))

        'Summarisers
        LicenceSummarisers = New List(Of IGetSummary(Of LicenceSummary))

        ' The Standard summariser yields StandardLicenceSummary, so GetSummaryCast adapts it to
        ' the list's IGetSummary(Of LicenceSummary); the Terminal/Citrix entry already matches.
        LicenceSummarisers.Add(New GetSummaryCast(New GetSummaryWithOutRefresh(Of StandardLicenceSummary)(New StandardGeneralSummariser(LicenceStore, Validator, Config.ComputerIdManager),
                                                                              New StandardLicenceSummariser(Config.WarningDays, UserStore, LicenceStore, New RdpValidator()),
                                                                              UserStore, LicenceType.Standard)))

        LicenceSummarisers.Add(New GetSummaryWithOutRefresh(Of LicenceSummary)(New TcGeneralSummariser(LicenceStore, Validator, Config.ComputerIdManager),
                                                                              New TcLicenceSummariser(Config.WarningDays, UserStore, LicenceStore, Config.ComputerIdManager),
                                                                              UserStore, LicenceType.TerminalCitrix))

        'Reg Code Store
        RegistrationCodeStore = New StandardRegCodeStore(New RegistrationSerialiser(Config.RegistrationDisplayTag, Config.EncryptedDisplayTag, New XmlSerialiser(Of RegistrationDto), encr), New StandardRegDtoStore(UserStore, Config.ComputerIdManager, oldComputerIdManager))

        ' Called last so it receives the final config, including any IgnoreSslErrors and
        ' LicenceServiceUrl values taken from app settings.
        Common.Service.CertificateBypass.Initialise(Config)
    End Sub
    ''' <summary>
    ''' Settable, so a caller can swap any part after construction; Build reads these properties
    ''' only when it is called.
    ''' </summary>
    Public Property LicenceTypeSelector As ILicTypeSelector
    Public Property Validator As ILicenceValidator
    Public Property ServiceManagers As List(Of IServiceManager)
    Public Property LicenceStore As ILicenceStore
    Public Property UserStore As IStore(Of UserInfo)
    Public Property LogStore As IStore(Of String)
    Public Property RegistrationCodeStore As IGetStore(Of String)

    Public Property LicenceSummarisers As List(Of IGetSummary(Of LicenceSummary))

    Public Function Build() As ILicenceManager
        ' Each call makes a new manager but reuses the builder's stores, validator and service
        ' managers, so managers from repeated calls share them; only the CompanyIdRefresher is new
        ' each time.
        Return New LicenceManager(LicenceTypeSelector, LicenceSummarisers, ServiceManagers, New LicManagerStore(UserStore, LicenceStore, LogStore, RegistrationCodeStore), Validator, New CompanyIdRefresher(Validator, LicenceStore, UserStore))
    End Function

    ''' <summary>
    ''' Fills every listed setting on startConfig, or on a new config if it is Nothing, overwriting
    ''' values already there; properties not listed here keep their values.
    ''' </summary>
    Public Shared Function GetDefaultConfig(Optional startConfig As LicenceConfig = Nothing) As LicenceConfig
        Dim configToReturn As LicenceConfig = startConfig

        If configToReturn Is Nothing Then
            configToReturn = New LicenceConfig
        End If

        With configToReturn
            .LogFileName = "Log"
            .UserInfoFileName = "UserInfo"

            'Note: If changing the storage folder, then the legacy computer id file will need moving over too
            .StorageFolder = Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData) & "\Prilelia\Licence\"
            .LicenceFileName = "PrileliaLicence"
            .WarningDays = 7
            .ActivationDisplayTag = "Prilelia_Activation_2014"
            .RegistrationDisplayTag = "Prilelia_Registration_2014"
            .EncryptedDisplayTag = "EncryptedData"
            .EncryptionKey = "ENCRYPTION_KEY_PLACEHOLDER"
            .SignatureKey = "<RSAKeyValue><Modulus>SIGNATURE_MODULUS_PLACEHOLDER</Modulus><Exponent>AQAB</Exponent></RSAKeyValue>"

            ' Reads the StorageFolder assigned above, so this line must stay after it.
            .OldComputerIdConfig = New OldCidConfig("V1ComputerIds", .StorageFolder, "Prilelia.Licence.ComputerIdWriter.exe")
            .LicenceServiceUrl = "https://licence.prilelia.example/AppService4/PrileliaLicenceService.svc"
            .ComputerIdManager = New ComputerIdManager
        End With

        Return configToReturn
    End Function

    ''' <summary>
    ''' Each name must match a LicenceConfig property exactly. A missing or blank setting, an
    ''' unknown name (Single throws) or a failed conversion is caught and skipped, leaving the
    ''' current value. For a Boolean property, a setting of "true" becomes True through
    ''' Convert.ChangeType.
    ''' </summary>
    Private Shared Sub SetFromAppSettings(ByRef config As LicenceConfig, propNames As ICollection(Of String))
        Dim props As PropertyInfo() = GetType(LicenceConfig).GetProperties

        For Each propName In propNames
            Try
                Dim appSetting As String = ConfigurationManager.AppSettings(propName)

                If String.IsNullOrWhiteSpace(appSetting) Then
                    Throw New Exception
                End If

                Dim prop As PropertyInfo = props.Single(Function(p) p.Name = propName)

                Dim converted As Object = Convert.ChangeType(appSetting, prop.PropertyType)

                prop.SetValue(config, converted)
            Catch ex As Exception
            End Try
        Next
    End Sub
End Class
