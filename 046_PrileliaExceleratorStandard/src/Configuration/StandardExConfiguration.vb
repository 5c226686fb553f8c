Imports System.Configuration
Imports Prilelia.Excelerator.Configuration
Imports Prilelia.Excelerator.Designer

Namespace Configuration
''' <summary>
''' The configuration of the Standard edition: the user's Excelerator configuration
''' (ExConfiguration), also given through the interface the IxleVo add-in reads it by, and the
''' licence settings kept beside it in the user's configuration file.
''' </summary>
Public Class StandardExConfiguration
    Inherits ExConfiguration
    Implements IStandardExConfiguration

    ''' <summary>
    ''' A single persister serves this configuration object. Reading and saving the licence settings
    ''' both go through it, against the same section.
    ''' </summary>
    Private ReadOnly _licenceConfiguration As New LicenceConfigurationPersist

    ''' <summary>
    ''' The section's key is copied into a new LicenceSettings, so changing the returned object
    ''' changes nothing stored. Callers must pass it to SaveLicenceSettings to keep a change.
    ''' </summary>
    Public Function GetLicenceSettings() As LicenceSettings Implements IStandardExConfiguration.GetLicenceSettings
        ' A new section starts with the section's default key, 0: the licence code's own method, A.
        Dim section = _licenceConfiguration.GetSettings(Sub(s) s.AlgorithmKey = 0)
        Return New LicenceSettings With {.AlgorithmKey = section.AlgorithmKey}
    End Function

    Public Sub SaveLicenceSettings(settings As LicenceSettings) Implements IStandardExConfiguration.SaveLicenceSettings
        ' Only AlgorithmKey is copied onto the section inside the setter action that SaveSettings
        ' receives.
        _licenceConfiguration.SaveSettings(Sub(s) s.AlgorithmKey = settings.AlgorithmKey)
    End Sub

    ''' <summary>
    ''' These members are private and implement IExConfiguration explicitly, so they are reached
    ''' only through the interface. Each converts between the DTOs the base stores and the settings
    ''' objects the interface uses.
    ''' </summary>
    Private Function UserConfigFileMap() As ExeConfigurationFileMap Implements IExConfiguration.UserConfigFileMap
        Return UserConfigFileMap2()
    End Function

    ''' <summary>
    ''' Each call builds a fresh ExceleratorSettings from the base's DTO, so callers never share one
    ''' instance.
    ''' </summary>
    Private Function GetSettings() As ExceleratorSettings Implements IExConfiguration.GetExceleratorSettings
        Dim settings As New ExceleratorSettings
        settings.CopyFromDTO(GetExceleratorSettings())
        Return settings
    End Function

    ''' <summary>
    ''' This is the reverse path: the settings object produces its DTO, and the DTO is what the base
    ''' saves.
    ''' </summary>
    Private Sub SaveSettings(exSettings As ExceleratorSettings) Implements IExConfiguration.SaveExceleratorSettings
        SaveExceleratorSettings(exSettings.CreateDTO())
    End Sub

    ''' <summary>
    ''' The designer attributes are read the same way: a new object is filled from the stored DTO.
    ''' </summary>
    Private Function GetDesigner() As ExtendedRangeAttributes Implements IExConfiguration.GetDesignerSettings
        Dim attributes As New ExtendedRangeAttributes
        attributes.CopyFromDTO(GetDesignerSettings())
        Return attributes
    End Function

    Private Sub SaveDesigner(exRangeAttributes As ExtendedRangeAttributes) Implements IExConfiguration.SaveDesignerSettings
        ' Here an empty DTO is created and then filled by CopyToDTO, rather than returned by a
        ' CreateDTO method as the Excelerator settings are.
        Dim dto As New Prilelia.Excelerator.Types.Configuration.ExtendedRangeAttributesDTO
        exRangeAttributes.CopyToDTO(dto)
        SaveDesignerSettings(dto)
    End Sub

    Private Function GetApplication() As ApplicationSection Implements IExConfiguration.GetApplicationSettings
        ' Only ModuleDefinitionLoadPath is carried into the returned section.
        Return New ApplicationSection With {.ModuleDefinitionLoadPath = GetModuleDefinitionLoadPath()}
    End Function

    Private Sub SaveApplication(appSection As ApplicationSection) Implements IExConfiguration.SaveApplicationSettings
        SaveApplicationSettings(appSection)
    End Sub

    Private Function GetSpreadsheetIO() As Prilelia.Excelerator.Interfaces.ISpreadsheetIOConfiguration Implements ISpreadsheetIOConfigurationProvider.GetSpreadsheetIOSettings
        ' Only ValidateLengthOnLoad is carried across, wrapped in the private
        ' SpreadsheetIOSettings holder.
        Return New SpreadsheetIOSettings With {.ValidateLengthOnLoad = GetSpreadsheetIOSettings().ValidateLengthOnLoad}
    End Function

    Private Sub SaveSpreadsheetIO(exRangeAttributes As Prilelia.Excelerator.Interfaces.ISpreadsheetIOConfiguration) Implements ISpreadsheetIOConfigurationProvider.SaveSpreadsheetIOSettings
        ' The value read is wrapped in SpreadsheetIOSettings, but on save it is copied into a
        ' SpreadsheetIOConfiguration, so the two directions use different types.
        SaveSpreadsheetIOSettings(New SpreadsheetIOConfiguration With {.ValidateLengthOnLoad = exRangeAttributes.ValidateLengthOnLoad})
    End Sub

    Private Class SpreadsheetIOSettings
        Implements Prilelia.Excelerator.Interfaces.ISpreadsheetIOConfiguration

        ''' <summary>
        ''' This is the minimal holder that lets the read path return the interface without exposing
        ''' a public type.
        ''' </summary>
        Public Property ValidateLengthOnLoad As Boolean Implements Prilelia.Excelerator.Interfaces.ISpreadsheetIOConfiguration.ValidateLengthOnLoad
    End Class

    ''' <summary>
    ''' The licence settings' section, "LicenceSettings", in the user's configuration file.
    ''' </summary>
    Private Class LicenceConfigurationPersist
        Inherits ExBaseConfiguration(Of LicenceSection)

        Protected Overrides ReadOnly Property SectionName As String
            Get
                ' This string picks the section that is read and written. Changing it would leave
                ' settings already saved under the old name unread.
                Return "LicenceSettings"
            End Get
        End Property
    End Class
End Class

Public Class LicenceSection
    Inherits ConfigurationSection

    ''' <summary>
    ''' The key is optional and defaults to 0, so a configuration file without it reads as key 0.
    ''' </summary>
    <ConfigurationProperty("AlgorithmKey", DefaultValue:=0, IsRequired:=False)>
    Public Property AlgorithmKey As Integer
        Get
            ' Values live in the ConfigurationElement's bag under the name declared in the
            ' attribute, so this string key must stay the same as that name.
            Return CInt(Me("AlgorithmKey"))
        End Get
        Set(value As Integer)
            ' The setter writes to the same bag entry the getter reads.
            Me("AlgorithmKey") = value
        End Set
    End Property
End Class
End Namespace
