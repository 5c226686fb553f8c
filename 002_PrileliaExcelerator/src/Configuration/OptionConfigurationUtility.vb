' Supplies shared paths and a cached file map for a UserOptions.config file kept in both local and
' roaming application data, with Excelerator.config beside the executable. It also offers a
' shortcut that loads one application's options. GetApplicationOptions first opens the mapped
' configuration at roaming-user level. It then returns the section read through
' OptionsConfigurationService for the given application name.
Imports System.Configuration
Namespace Prilelia.Excelerator.Configuration
Public Class OptionConfigurationUtility

    Private Shared _userOptionsConfigurationFileMap As ExeConfigurationFileMap
    Public Shared Function UserOptionPath() As String
        Return Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData) & "\Prilelia\Excelerator\UserOptions.config"
    End Function
    Public Shared Function RoamingOptionPath() As String
        Return Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) & "\Prilelia\Excelerator\UserOptions.config"
    End Function
    Public Shared Function UserOptionFileMap() As System.Configuration.ExeConfigurationFileMap
        ' Created on the first call and shared by every later caller for the life of the process.
        If _userOptionsConfigurationFileMap Is Nothing Then
            _userOptionsConfigurationFileMap = New System.Configuration.ExeConfigurationFileMap
            With _userOptionsConfigurationFileMap
                .LocalUserConfigFilename = UserOptionPath()
                .RoamingUserConfigFilename = RoamingOptionPath()
                .ExeConfigFilename = AppDomain.CurrentDomain.BaseDirectory & "\Excelerator.config"
            End With
        End If
        Return _userOptionsConfigurationFileMap
    End Function
    Public Shared Function GetApplicationOptions(applicationName As String) As ApplicationOptionsSection

        System.Configuration.ConfigurationManager.OpenMappedExeConfiguration(UserOptionFileMap(), ConfigurationUserLevel.PerUserRoaming)
        ' The returned section comes from this service, keyed by applicationName.
        Dim optionsService As New OptionsConfigurationService(Of ApplicationOptionsSection)(applicationName)
        Return optionsService.GetConfig()
    End Function
End Class
End Namespace
