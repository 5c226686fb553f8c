Imports Prilelia.API.Types.Licence

Namespace UserControls.Licence.Support
''' <summary>
''' One row of the activation screen: a module and its licence, Nothing where the activation
''' holds none for it.
''' </summary>
Public Class ProductDTO
    Public Sub New(name As String, licenceInfo As LicenceInfo)
        Me.Name = name
        Me.LicenceInfo = licenceInfo
    End Sub

    Public ReadOnly Property Name As String
    Public ReadOnly Property LicenceInfo As LicenceInfo

    Public ReadOnly Property IsUnrestricted As Boolean
        Get
            Return LicenceInfo IsNot Nothing AndAlso LicenceInfo.LicenceType = LicenceType.UnrestrictedDemo
        End Get
    End Property
End Class
End Namespace
