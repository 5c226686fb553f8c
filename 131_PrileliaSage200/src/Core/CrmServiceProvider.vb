' Keeps one logged-on session with the CRM web service, using the connection settings from
' CrmSettings. Reading Service logs on when needed: it creates the service with the configured
' URL, logs on, and puts the returned session id in the SOAP header. Later reads reuse that
' session until Logoff clears the connected flag. Each method re-reads the settings through
' IsCrmLinked, so every call checks the current URL and user name.
Imports Prilelia.Sage200.CrmService
Imports Prilelia.Sage200.Server.Types.Interfaces

Namespace Core
    Public Class CrmServiceProvider
        Implements ICrmServiceProvider

        Private _crmService As WebService
        Private _isConnected As Boolean
        Private _crmSettingsDto As Prilelia.Sage200.Server.Types.CRMSettingsDto

        Public Property CrmSettings As ICRMSettings

        Friend ReadOnly Property Service As WebService

            Get
                ' Logon returns at once when already connected or not linked, so an unlinked
                ' provider returns Nothing here.
                Logon()
                Return _crmService
            End Get
        End Property

        Friend ReadOnly Property IsConnected As Boolean
            Get
                Return _isConnected
            End Get
        End Property


        Friend Sub Logon()
            If Not IsCrmLinked Then Return

            If Not _isConnected Then

                If _crmService Is Nothing Then
                    CreateServiceInstance()
                End If
                Dim user As Object
                Dim settings As Server.Types.CRMSettingsDto = ReadSetting()
                user = _crmService.logon(settings.UserName, settings.Password)
                settings = Nothing
                _crmService.SessionHeaderValue = New Prilelia.Sage200.CrmService.SessionHeader()
                ' The logon result is held as Object, so sessionid is resolved late-bound at run
                ' time.
                _crmService.SessionHeaderValue.sessionId = user.sessionid
                _isConnected = True
            End If
        End Sub

        Friend Sub Logoff()
            If Not _isConnected Then Return
            If Not IsCrmLinked Then Return

            ' The service instance is kept after logoff, so the next Logon reuses it and its
            ' original URL.
            _crmService.logoff(_crmService.SessionHeaderValue.sessionId)
            _isConnected = False
        End Sub

        Private Sub CreateServiceInstance()
            If Not IsCrmLinked Then Return

            If _crmService Is Nothing Then
                _crmService = New WebService
                _crmService.Url = ReadSetting().URL
            End If

        End Sub

        Private Function ReadSetting() As Prilelia.Sage200.Server.Types.CRMSettingsDto
            ' With no CrmSettings an empty DTO is returned, so IsCrmLinked is False.
            If CrmSettings Is Nothing Then Return New Prilelia.Sage200.Server.Types.CRMSettingsDto
            _crmSettingsDto = CrmSettings.ReadSettings()
            Return _crmSettingsDto
        End Function

        Public ReadOnly Property IsCrmLinked As Boolean Implements ICrmServiceProvider.IsCrmLinked
            Get
                Dim settings = ReadSetting()
                ' Both values must be non-blank. For example, a URL with an empty user name gives
                ' False, and Logon, Logoff and CreateServiceInstance then do nothing.
                Return (Not String.IsNullOrWhiteSpace(settings.URL)) AndAlso (Not String.IsNullOrWhiteSpace(settings.UserName))
            End Get
        End Property

        Public ReadOnly Property IsConnector As Boolean Implements ICrmServiceProvider.IsConnector
            Get
                Return ReadSetting().UseConnector
            End Get
        End Property

        Public Function ServiceInstanceProvider() As IServiceInstanceProvider Implements ICrmServiceProvider.ServiceInstanceProvider
            Return New ServiceInstanceProvider(Me)
        End Function

    End Class
End Namespace
