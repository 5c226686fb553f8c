' Assembles a licence UI manager. The constructor settles a UI configuration and builds the
' licence manager from the optional API config change. It then creates registration and summary
' models that share one offline activation model. Build creates the manager and links each model
' back to it, so registration can open the summary and the summary can open registration. Build
' must follow construction, and calling it again rebinds the same models to a new manager.
Imports Prilelia.Lic.Api
Imports Prilelia.Lic.Api.NonEnterprise
Imports Prilelia.Lic.UI.Common.Logic
Imports Prilelia.Lic.UI.Standard.Logic
Imports Prilelia.Lic.UI.Standard.Types

Public Class LicenceUiManagerBuilder
    ''' <param name="changeUiConfig">Change the UI manager configuration</param>
    ''' <param name="changeApiConfig">Change the licence manager configuration </param>
    Public Sub New(Optional changeUiConfig As Func(Of UiConfig, UiConfig) = Nothing, Optional changeApiConfig As Func(Of LicenceConfig, LicenceConfig) = Nothing)

        Dim currentConfig As UiConfig = GetDefaultConfig()
        If changeUiConfig IsNot Nothing Then
            Dim config As UiConfig = changeUiConfig(currentConfig)
            If config Is Nothing Then
                Throw New ArgumentException("The config provided cannot be null", NameOf(changeUiConfig))
            Else
                currentConfig = config
            End If
        End If
        
        ' Every public instance property of the final config must be non-null, not only AuthUrl,
        ' and the first null one found is reported by name.
        Dim propertyNames = currentConfig.[GetType]().GetProperties(Reflection.BindingFlags.Instance Or Reflection.BindingFlags.Public)
        Dim missingProp = propertyNames.FirstOrDefault(Function(p) p.GetValue(currentConfig) Is Nothing)
        If missingProp IsNot Nothing Then Throw New ArgumentNullException(missingProp.Name)


        Dim builder = New LicenceManagerBuilder(changeApiConfig)
        LicenceManager = builder.Build()
        Dim offlineActivationModel = New OfflineActivationModel(LicenceManager)
        _regModel = New RegistrationModel(LicenceManager, offlineActivationModel, New LoginForm(currentConfig.AuthUrl))
        _sumModel = New SummaryModel(LicenceManager, offlineActivationModel)
        SummaryModel = _sumModel
        RegistrationModel = _regModel
    End Sub

    Private _regModel As RegistrationModel
    Private _sumModel As SummaryModel


    ''' <summary>
    ''' AuthUrl is overwritten even on a supplied start config, and because UiConfig is a reference
    ''' type that caller's object itself is changed.
    ''' </summary>
    Public Shared Function GetDefaultConfig(Optional startConfig As UiConfig = Nothing) As UiConfig
        Dim defaultConfig As UiConfig = If(startConfig Is Nothing, New UiConfig(), startConfig)
        defaultConfig.AuthUrl = "https://auth.licensing.example/oauth/redirectout2.html?state="
        Return defaultConfig
    End Function


    Public Property LicenceManager As Api.NonEnterprise.LicenceManager.ILicenceManager

    Public Property SummaryModel As ISummaryModel
    Public Property RegistrationModel As IRegistrationModel
    Public Function Build() As LicenceUiManager.ILicenceUiManager
        Dim uiMan = New LicenceUiManager.LicenceUiManager(LicenceManager, SummaryModel, RegistrationModel)
        ' The callbacks are set here, not in the constructor, because the manager they point at
        ' only exists once Build runs.
        _regModel.LaunchSummary = AddressOf uiMan.LaunchSummary
        _sumModel.LaunchRegistrationAction = AddressOf uiMan.LaunchRegistration
        Return uiMan
    End Function

End Class
