' Declares two licence services that differ only in the product codes they report.
' POReceiptsExLicence supplies one pair of standard and enterprise codes, and POReceiptsLicence
' supplies the API pair, with each code ending in PR.
Option Explicit On
Option Strict On

Imports Prilelia.API.Types
Imports Prilelia.API.Common
Imports Prilelia.API.Framework
Imports Prilelia.API.Framework.Configuration
Imports Prilelia.API.Framework.Licence
Imports Prilelia.API.Framework.Interfaces

Public Class POReceiptsExLicence
    Inherits LicenceService

    Public Overrides ReadOnly Property ProductCode As String
        Get
            Return "E1000PORSTPR"
        End Get
    End Property

    Public Overrides ReadOnly Property EnterpriseProductCode As String
        Get
            Return "E1000PORENPR"
        End Get
    End Property

End Class

''' <summary>
''' This class has the same shape as POReceiptsExLicence, and only the returned strings differ.
''' </summary>
Public Class POReceiptsLicence
    Inherits LicenceService

    Public Overrides ReadOnly Property ProductCode As String
        Get
            Return "E1000PORSTAPIPR"
        End Get
    End Property

    Public Overrides ReadOnly Property EnterpriseProductCode As String
        Get
            Return "E1000PORENAPIPR"
        End Get
    End Property
End Class
