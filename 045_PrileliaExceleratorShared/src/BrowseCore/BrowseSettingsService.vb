Imports Prilelia.Excelerator.Configuration

Namespace Prilelia.Excelerator.Shared.BrowseCore
''' <summary>
''' Manages the storage of browse settings in the roaming options path.
''' </summary>
Public Class BrowseSettingsService
    Inherits ExceleratorJsonSettingsService

    ''' <summary>
    ''' Gets the complete path to the settings folder.
    ''' Combines the roaming options path with the settings folder name.
    ''' </summary>
    ''' <value>The full path to the browse settings storage directory.</value>
    Protected Overrides ReadOnly Property SettingsFolder As String
        Get
            ' Settings are kept in a BrowseSettings subfolder of RoamingOptionPath; renaming it
            ' leaves files saved under the old name unread.
            Return IO.Path.Combine(RoamingOptionPath, "BrowseSettings")
        End Get
    End Property
End Class
End Namespace
