' Holds the UI's authentication URL as a plain settable property.
Imports Prilelia.Lic.Api.Common.Configuration
Imports Prilelia.Lic.Api.Common.Implementation
Imports Prilelia.Lic.Api.Common.Storage

Public Class UiConfig
    Public Property AuthUrl As String
End Class
