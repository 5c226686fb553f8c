' Builds one ExeConfigurationFileMap that points the local-user, roaming-user and executable
' configuration at fixed files, and returns it to every caller. The three overridable properties
' supply the paths. The map is cached in a shared field on the first call, so it belongs to the
' class and not to an instance. Every later call, on any instance or subclass, gets that first map
' even if its overrides differ.
Imports System.Configuration

Namespace Prilelia.Excelerator.Configuration
Public Class ConfigurationFileMapProvider : Implements IConfigurationFileMapProvider
    Private Shared _exeConfigurationFileMap As ExeConfigurationFileMap

    Public Function GetConfigFileMap() As ExeConfigurationFileMap Implements IConfigurationFileMapProvider.GetConfigFileMap
        ' Built only on the first call, so changes to the properties after that have no effect.
        If _exeConfigurationFileMap Is Nothing Then
            _exeConfigurationFileMap = New ExeConfigurationFileMap
            With _exeConfigurationFileMap
                .LocalUserConfigFilename = UserConfigPath
                .RoamingUserConfigFilename = RoamingOptionPath
                .ExeConfigFilename = AppDomain.CurrentDomain.BaseDirectory & "\" & ExeConfigFileName
            End With
        End If
        Return _exeConfigurationFileMap
    End Function

    Protected Overridable ReadOnly Property UserConfigPath As String
        Get
            Return Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData) & "\Prilelia\Excelerator\User.config"
        End Get
    End Property

    Protected Overridable ReadOnly Property RoamingOptionPath As String
        Get
            Return Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) & "\Prilelia\Excelerator\User.config"
        End Get
    End Property

    Protected Overridable ReadOnly Property ExeConfigFileName As String
        Get
            Return "Excelerator.config"
        End Get
    End Property

End Class
End Namespace
