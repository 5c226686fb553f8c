Imports Prilelia.Sage200.Server.Types
Imports Prilelia.Sage200.Server.Types.Interfaces

Namespace Sage200

    ' The CRM settings as the user keeps them (the settings screen's store is the client's).
    Public Class CrmSettingsStore
        Implements ICRMSettings

        Public Property Settings As New CRMSettingsDTO

        Public Function ReadSettings() As CRMSettingsDTO Implements ICRMSettings.ReadSettings
            Return Settings
        End Function
    End Class
End Namespace
