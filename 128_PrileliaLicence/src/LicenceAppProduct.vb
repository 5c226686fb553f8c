Imports Prilelia.API.Types.Interfaces

''' <summary>
''' The product side of LicenceApp: each product's licence class names the product and gives the
''' seed its activation codes were made with. The licence file handle and the flags read from it
''' live here too.
''' </summary>
Partial Public MustInherit Class LicenceApp

    Public MustOverride ReadOnly Property Product As String Implements ILicenceApp.Product

    ''' <summary>
    ''' The primary seed of the product's activation codes; Seed2 is the secondary one.
    ''' </summary>
    Protected MustOverride ReadOnly Property Seed As Integer

    ''' <summary>
    ''' The product's key under HKLM, which holds the licence method and location settings.
    ''' </summary>
    Protected ReadOnly Property RegPath As String
        Get
            Return "SOFTWARE\Prilelia\Excel\" & Product
        End Get
    End Property

    ''' <summary>
    ''' The handle of the licence file opened by CheckLicense.
    ''' </summary>
    Private _fHandle As Integer

    Private _dontLoadSettings As Boolean

    Private _terminalServicesRequired As Boolean

    Private _NoAlias As Boolean

    Private _useAlternatePath As Boolean

    Private _useRegistry As Boolean

End Class
