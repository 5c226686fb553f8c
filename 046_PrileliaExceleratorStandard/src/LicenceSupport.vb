' Exposes a licence activation service and a licence store as settable properties to satisfy
' ILicenceSupport.
Imports Prilelia.Licence

Public Class LicenceSupport
    Implements ILicenceSupport

    Public Property LicenceActivationService As LicenceActivationService


    Public Property LicenceStore As ILicenceStore

End Class
