Imports Prilelia.Excelerator.Configuration

Namespace Configuration
''' <summary>
''' The configuration of the Standard edition: the Excelerator configuration with the licence
''' settings beside it.
''' </summary>
Public Interface IStandardExConfiguration
    Inherits IExConfiguration

    Function GetLicenceSettings() As LicenceSettings
    Sub SaveLicenceSettings(settings As LicenceSettings)
End Interface
End Namespace
